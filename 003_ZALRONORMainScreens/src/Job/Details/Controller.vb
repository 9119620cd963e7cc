' Connects the job details screen's controls to their handlers, so that the screen's behaviour
' lives in the business logic object while this class only joins the two. The constructor takes
' one Configuration and reads the controls from its Fields and the handler methods from its
' BusinessLogic. It attaches each pair with AddHandler and keeps no state of its own. Nothing here
' removes the handlers, so they stay attached for as long as the controls raise events.
Imports ZALRONOR.Common.BusinessLogic
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace Job.Details

    ''' <summary>
    ''' Has no fields or methods beyond the constructor, so building an instance is what performs
    ''' all of the wiring.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' Both config.Fields and config.BusinessLogic must already be set, because the first
        ''' AddHandler dereferences Fields and binds a delegate to BusinessLogic, and a Nothing in
        ''' either throws. Building a second Controller on the same config attaches every handler
        ''' again, so each event would then run its handler twice.
        ''' </summary>
        Public Sub New(config As Configuration)

            ' The With block only shortens the handler side (.BusinessLogic); the controls are
            ' still reached through config.Fields in full.
            With config

                ' Tab Control Events
                AddHandler config.Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                ' Button Events
                AddHandler config.Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                ' The main, job item and job option cancel buttons all share CancelButton_Click,
                ' so that handler must use its sender if it needs to know which tab's cancel was
                ' pressed.
                AddHandler config.Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler config.Fields.JobItemSaveButton.Click, AddressOf .BusinessLogic.JobItemSaveButton_Click
                AddHandler config.Fields.JobItemCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler config.Fields.JobOptionSaveButton.Click, AddressOf .BusinessLogic.JobOptionSaveButton_Click
                AddHandler config.Fields.JobOptionCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler config.Fields.MarkAsCompleteButton.Click, AddressOf .BusinessLogic.MarkAsCompleteButton_Click
                AddHandler config.Fields.CancelJobButton.Click, AddressOf .BusinessLogic.CancelJobButton_Click
                AddHandler config.Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                ' Visual Basic names are case-insensitive, so the upper-case handler names bind to
                ' their methods exactly as the mixed-case ones do.
                AddHandler config.Fields.EditJob_CopyButton.Click, AddressOf .BusinessLogic.EDITJOB_COPYBUTTON_Click
                AddHandler config.Fields.Main_EditQuoteButton.Click, AddressOf .BusinessLogic.MAIN_EDITQUOTEBUTTON_Click
                AddHandler config.Fields.Main_FileLocationSelectorButton.Click, AddressOf .BusinessLogic.Main_FileLocationSelectorButton_Click
                AddHandler config.Fields.Main_ExtViewFileFolderButton.Click, AddressOf .BusinessLogic.Main_ExtViewFileFolderButton_Click
                AddHandler config.Fields.Main_ViewJobProductButton.Click, AddressOf .BusinessLogic.MAIN_VIEWJOBPRODUCTBUTTON_Click

                ' Grid Events
                AddHandler config.Fields.JobItemGrid.ButtonClick, AddressOf .BusinessLogic.JobItemGrid_ButtonClick
                ' GridChanged, Leave, CellEditorInitialised and RowClick are events of the grid
                ' control type in use here, and each one is routed to its own JobItemGrid handler.
                AddHandler config.Fields.JobItemGrid.GridChanged, AddressOf .BusinessLogic.JobItemGrid_GridChanged
                AddHandler config.Fields.JobItemGrid.Leave, AddressOf .BusinessLogic.JobItemGrid_Leave
                AddHandler config.Fields.JobItemGrid.CellEditorInitialised, AddressOf .BusinessLogic.JobItemGrid_CellEditorInitialised
                AddHandler config.Fields.JobItemGrid.RowClick, AddressOf .BusinessLogic.JobItemGrid_RowClick

                ' The option grid repeats the item grid's five events one for one, but with
                ' separate JobOption handlers, so the two grids never share a handler.
                AddHandler config.Fields.JobOptionGrid.ButtonClick, AddressOf .BusinessLogic.JobOptionGrid_ButtonClick
                AddHandler config.Fields.JobOptionGrid.GridChanged, AddressOf .BusinessLogic.JobOptionGrid_GridChanged
                AddHandler config.Fields.JobOptionGrid.Leave, AddressOf .BusinessLogic.JobOptionGrid_Leave
                AddHandler config.Fields.JobOptionGrid.CellEditorInitialised, AddressOf .BusinessLogic.JobOptionGrid_CellEditorInitialised
                AddHandler config.Fields.JobOptionGrid.RowClick, AddressOf .BusinessLogic.JobOptionGrid_RowClick


                ' Control Value Changed
                AddHandler config.Fields.BuildTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.BuildTypeIDComboBox_SelectedValueChanged
                ' Each event in this block has exactly one handler, so the order of these
                ' AddHandler lines does not decide the order in which the handlers run.
                AddHandler config.Fields.CabTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CabTypeIDComboBox_SelectedValueChanged
                AddHandler config.Fields.ChassisColourTextBox.TextChanged, AddressOf .BusinessLogic.ChassisColourTextBox_TextChanged
                AddHandler config.Fields.ChassisNoTextBox.TextChanged, AddressOf .BusinessLogic.ChassisNoTextBox_TextChanged
                AddHandler config.Fields.ClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDComboBox_SelectedValueChanged
                AddHandler config.Fields.EndClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.EndClientIDComboBox_SelectedValueChanged
                AddHandler config.Fields.GVWTextBox.TextChanged, AddressOf .BusinessLogic.GVWTextBox_TextChanged
                AddHandler config.Fields.HeightDimensionTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HeightDimensionTypeIDComboBox_SelectedValueChanged
                ' The event to hook depends on the control type: check boxes raise
                ' ToggleStateChanged, combo boxes SelectedValueChanged, text boxes TextChanged and
                ' date pickers ValueChanged, so a newly added control needs the event its own type
                ' raises.
                AddHandler config.Fields.IsNextJobBatchCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNextJobBatchCheckBox_ToggleStateChanged
                AddHandler config.Fields.IsReadyToPurchaseCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsReadyToPurchaseCheckBox_ToggleStateChanged
                AddHandler config.Fields.IsVehicleOnSiteCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVehicleOnSiteCheckBox_ToggleStateChanged
                AddHandler config.Fields.JobByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobByUIDComboBox_SelectedValueChanged
                AddHandler config.Fields.JobPriceTextBox.TextChanged, AddressOf .BusinessLogic.JobPriceTextBox_TextChanged
                AddHandler config.Fields.LengthDimensionTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LengthDimensionTypeIDComboBox_SelectedValueChanged
                AddHandler config.Fields.ManufacturerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufacturerIDComboBox_SelectedValueChanged
                AddHandler config.Fields.NoOfAxlesTextBox.TextChanged, AddressOf .BusinessLogic.NoOfAxlesTextBox_TextChanged
                AddHandler config.Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
                AddHandler config.Fields.PORefTextBox.TextChanged, AddressOf .BusinessLogic.PORefTextBox_TextChanged
                AddHandler config.Fields.ProductionYearTextBox.TextChanged, AddressOf .BusinessLogic.ProductionYearTextBox_TextChanged
                ' The start and target completion dates have separate handlers, so any check that
                ' compares the two dates has to live in the business logic rather than here.
                AddHandler config.Fields.StartDateDatePicker.ValueChanged, AddressOf .BusinessLogic.StartDateDatePicker_ValueChanged
                AddHandler config.Fields.TargetCompletionDateDatePicker.ValueChanged, AddressOf .BusinessLogic.TargetCompletionDateDatePicker_ValueChanged
                AddHandler config.Fields.VehicleHeightTextBox.TextChanged, AddressOf .BusinessLogic.VehicleHeightTextBox_TextChanged
                AddHandler config.Fields.VehicleLengthTextBox.TextChanged, AddressOf .BusinessLogic.VehicleLengthTextBox_TextChanged
                AddHandler config.Fields.VehicleWidthTextBox.TextChanged, AddressOf .BusinessLogic.VehicleWidthTextBox_TextChanged
                AddHandler config.Fields.WidthDimensionTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.WidthDimensionTypeIDComboBox_SelectedValueChanged
                AddHandler config.Fields.ClientContactIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientContactIDComboBox_SelectedValueChanged
                AddHandler config.Fields.VehicleModelIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.VehicleModelIDComboBox_SelectedValueChanged
                ' A new field on the screen needs a control exposed on Fields, a matching handler
                ' on BusinessLogic and a line here, or its edits never reach the business logic.
                AddHandler config.Fields.AdditionalNotesTextBox.TextChanged, AddressOf .BusinessLogic.AdditionalNotesTextBox_TextChanged


            End With

        End Sub

    End Class

End Namespace
