' Ties every interactive control on the quote details screen to its handler. The constructor takes
' one Configuration, reads the controls from its Fields and the handler methods from its
' BusinessLogic, and subscribes each control event to a BusinessLogic method. The controller keeps
' no state of its own after construction. From then on, control flows from a control raising an
' event directly into BusinessLogic, so both Fields and BusinessLogic must already be populated
' when the controller is created.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace Quote.Details
	Public Class Controller
		''' <summary>
		''' Each AddressOf binds to whatever BusinessLogic instance the config holds at this moment,
		''' so assigning a new BusinessLogic to the config later does not rewire any event. Each
		''' AddHandler call adds another subscription, so constructing a second Controller over the
		''' same config makes every handler below run twice per event. A Nothing config raises a
		''' NullReferenceException at the first .Fields access, before any handler is attached.
		''' </summary>
		Sub New(ByVal config As Configuration)
			With config
				' TabChanged is the only tab event subscribed, so BusinessLogic learns of tab
				' switches through this single handler.
				AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				' The main, quote item and quote option cancel buttons all go to the one
				' CancelButton_Click method, so any change to that method affects all three
				' buttons at once.
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.QuoteItemSaveButton.Click, AddressOf .BusinessLogic.QuoteItemSaveButton_Click
				AddHandler .Fields.QuoteItemCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.QuoteOptionSaveButton.Click, AddressOf .BusinessLogic.QuoteOptionSaveButton_Click
				AddHandler .Fields.QuoteOptionCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				' Several target methods are in upper case, such as EDITQUOTEVERSIONBUTTON_Click.
				' Visual Basic names are case-insensitive, so these bind to the BusinessLogic
				' methods whatever casing those methods are declared with.
				AddHandler .Fields.EditQuoteVersionButton.Click, AddressOf .BusinessLogic.EDITQUOTEVERSIONBUTTON_Click
				AddHandler .Fields.EditQuoteCopyButton.Click, AddressOf .BusinessLogic.EDITQUOTECOPYBUTTON_Click
				AddHandler .Fields.EmailQuoteButton.Click, AddressOf .BusinessLogic.EmailQuoteButton_Click
				AddHandler .Fields.EditQuoteToJobButton.Click, AddressOf .BusinessLogic.EDITQUOTETOJOBBUTTON_Click
				AddHandler .Fields.MarkAsRejectedButton.Click, AddressOf .BusinessLogic.MarkAsRejectedButton_Click
				AddHandler .Fields.CancelQuoteButton.Click, AddressOf .BusinessLogic.CancelQuoteButton_Click
				AddHandler .Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
				AddHandler .Fields.Main_ViewJobButton.Click, AddressOf .BusinessLogic.MAIN_VIEWJOBBUTTON_Click
				AddHandler .Fields.Main_FileLocationSelectorButton.Click, AddressOf .BusinessLogic.Main_FileLocationSelectorButton_Click
				AddHandler .Fields.Main_ExtViewFileFolderButton.Click, AddressOf .BusinessLogic.Main_ExtViewFileFolderButton_Click
				AddHandler .Fields.Main_EditClientButton.Click, AddressOf .BusinessLogic.MAIN_EDITCLIENTBUTTON_Click
				' Each grid gets the same five events (ButtonClick, GridChanged, Leave,
				' CellEditorInitialised, RowClick), each sent to a handler specific to that grid.
				' The quote option block below mirrors this quote item block one event for one
				' event.
				AddHandler .Fields.QuoteItemGrid.ButtonClick, AddressOf .BusinessLogic.QuoteItemGrid_ButtonClick
				AddHandler .Fields.QuoteItemGrid.GridChanged, AddressOf .BusinessLogic.QuoteItemGrid_GridChanged
				AddHandler .Fields.QuoteItemGrid.Leave, AddressOf .BusinessLogic.QuoteItemGrid_Leave
				AddHandler .Fields.QuoteItemGrid.CellEditorInitialised, AddressOf .BusinessLogic.QuoteItemGrid_CellEditorInitialised
				AddHandler .Fields.QuoteItemGrid.RowClick, AddressOf .BusinessLogic.QuoteItemGrid_RowClick
				AddHandler .Fields.QuoteOptionGrid.ButtonClick, AddressOf .BusinessLogic.QuoteOptionGrid_ButtonClick
				AddHandler .Fields.QuoteOptionGrid.GridChanged, AddressOf .BusinessLogic.QuoteOptionGrid_GridChanged
				AddHandler .Fields.QuoteOptionGrid.Leave, AddressOf .BusinessLogic.QuoteOptionGrid_Leave
				AddHandler .Fields.QuoteOptionGrid.CellEditorInitialised, AddressOf .BusinessLogic.QuoteOptionGrid_CellEditorInitialised
				AddHandler .Fields.QuoteOptionGrid.RowClick, AddressOf .BusinessLogic.QuoteOptionGrid_RowClick
				' From here on, each editable field has a handler of its own, unlike the shared
				' cancel handler. Combo boxes report through SelectedValueChanged and text boxes
				' through TextChanged.
				AddHandler .Fields.BuildTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.BuildTypeIDComboBox_SelectedValueChanged
				AddHandler .Fields.CabTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CabTypeIDComboBox_SelectedValueChanged
				AddHandler .Fields.ClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDComboBox_SelectedValueChanged
				AddHandler .Fields.EndClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.EndClientIDComboBox_SelectedValueChanged
				AddHandler .Fields.GVWTextBox.TextChanged, AddressOf .BusinessLogic.GVWTextBox_TextChanged
				AddHandler .Fields.HeightDimensionTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HeightDimensionTypeIDComboBox_SelectedValueChanged
				AddHandler .Fields.IVAPriceTextBox.TextChanged, AddressOf .BusinessLogic.IVAPriceTextBox_TextChanged
				AddHandler .Fields.LengthDimensionTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LengthDimensionTypeIDComboBox_SelectedValueChanged
				AddHandler .Fields.ManufacturerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufacturerIDComboBox_SelectedValueChanged
				AddHandler .Fields.NoOfAxlesTextBox.TextChanged, AddressOf .BusinessLogic.NoOfAxlesTextBox_TextChanged
				AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
				AddHandler .Fields.ProductionYearTextBox.TextChanged, AddressOf .BusinessLogic.ProductionYearTextBox_TextChanged
				AddHandler .Fields.QuoteByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.QuoteByUIDComboBox_SelectedValueChanged
				' The quote date picker is the only control here wired through ValueChanged.
				AddHandler .Fields.QuoteDateDatePicker.ValueChanged, AddressOf .BusinessLogic.QuoteDateDatePicker_ValueChanged
				AddHandler .Fields.TotalExcVATTextBox.TextChanged, AddressOf .BusinessLogic.TotalExcVATTextBox_TextChanged
				AddHandler .Fields.VehicleHeightTextBox.TextChanged, AddressOf .BusinessLogic.VehicleHeightTextBox_TextChanged
				AddHandler .Fields.VehicleLengthTextBox.TextChanged, AddressOf .BusinessLogic.VehicleLengthTextBox_TextChanged
				AddHandler .Fields.VehicleQtyTextBox.TextChanged, AddressOf .BusinessLogic.VehicleQtyTextBox_TextChanged
				AddHandler .Fields.VehicleWidthTextBox.TextChanged, AddressOf .BusinessLogic.VehicleWidthTextBox_TextChanged
				AddHandler .Fields.WidthDimensionTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.WidthDimensionTypeIDComboBox_SelectedValueChanged
				' ClientContactIDComboBox and VehicleModelIDComboBox come after the alphabetical
				' run above but are wired the same way, one dedicated handler each.
				AddHandler .Fields.ClientContactIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientContactIDComboBox_SelectedValueChanged
				AddHandler .Fields.VehicleModelIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.VehicleModelIDComboBox_SelectedValueChanged
				' AdditionalNotesTextBox is a separate control from NotesTextBox and has its own
				' handler.
				AddHandler .Fields.AdditionalNotesTextBox.TextChanged, AddressOf .BusinessLogic.AdditionalNotesTextBox_TextChanged
			End With
		End Sub
	End Class
End Namespace
