' Connects the job list screen's controls to BusinessLogic. The constructor subscribes
' BusinessLogic methods to events of the tabs, the add-job button, the grid, the filter panel
' buttons and each filter control, and the class holds no state of its own. Value-change events
' feed one handler per filter, and Leave events give some filters a handler that runs when focus
' moves away. Each filter's Enter key calls the same handler as the Filter button. Configuration
' creates a single Controller, and only after Fields and BusinessLogic exist.
Option Strict On
Option Explicit On
Option Infer Off

Imports ZALRONOR.Main.Screens.Job.List

Namespace Job.List
    
    ''' <summary>
    ''' All the work happens in the constructor. Configuration keeps the instance, and nothing else
    ''' in it is used.
    ''' </summary>
    Public Class Controller
        
        ''' <summary>
        ''' config.Fields and config.BusinessLogic must not be Nothing, because AddressOf binds each
        ''' handler to the BusinessLogic instance present at this point. If that instance were later
        ''' replaced, these subscriptions would still call the old one. Running this constructor
        ''' twice on the same Fields would attach every handler twice.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            With config
                'This is where you link up the business logic to the events in the screens controls
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                ' Grid button clicks and row double-clicks go to separate handlers.
                AddHandler .Fields.AddJobButton.Click, AddressOf .BusinessLogic.ADDJOBBUTTON_Click
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                ' FilterButton_Click is also the target of every EnterKeyPressed subscription
                ' below, so pressing Enter in any filter acts as a Filter button press.
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

                ' Collapse and expand are separate buttons. Configuration disables the collapse
                ' button while the content panel is hidden.
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                'Add handlers for FILTER PANEL:
                'Client:
                AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
                ' Combo-box filters respond to SelectedValueChanged rather than to text edits.
                AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                'Contact:
                AddHandler .Fields.ClientContactIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientContactIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ClientContactIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                'Job No:
                AddHandler .Fields.JobNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.JobNoFilterTextBox_TextChanged
                ' Job No also handles Leave, so a handler runs when focus moves off the box as
                ' well as on each text change.
                AddHandler .Fields.JobNoFilterTextBox.Leave, AddressOf .BusinessLogic.JobNoFilterTextBox_Leave
                AddHandler .Fields.JobNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                'JObby:
                AddHandler .Fields.JobByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobByUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.JobByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                'Job Status:
                AddHandler .Fields.JobStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.JobStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                'Quote ID:
                AddHandler .Fields.QuoteIDFilterSelector.TextChanged, AddressOf .BusinessLogic.QuoteIDFilterSelector_TextChanged
                ' The quote selector's button has its own click handler, separate from the
                ' selector's text changes.
                AddHandler .Fields.QuoteIDFilterSelector_Button.Click, AddressOf .BusinessLogic.QuoteIDFilterSelector_Button_Click
                AddHandler .Fields.QuoteIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                'Chassis No:
                AddHandler .Fields.ChassisNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.ChassisNoFilterTextBox_TextChanged
                ' Chassis No and PO reference subscribe only TextChanged and Enter, whereas Job
                ' No, Production Year and Quote No also handle Leave.
                AddHandler .Fields.ChassisNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                'Purchase Order Reference:
                AddHandler .Fields.PORefFilterTextBox.TextChanged, AddressOf .BusinessLogic.PORefFilterTextBox_TextChanged
                AddHandler .Fields.PORefFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                'Production Year:
                AddHandler .Fields.ProductionYearFilterTextBox.TextChanged, AddressOf .BusinessLogic.ProductionYearFilterTextBox_TextChanged
                AddHandler .Fields.ProductionYearFilterTextBox.Leave, AddressOf .BusinessLogic.ProductionYearFilterTextBox_Leave
                AddHandler .Fields.ProductionYearFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                'Cab Type:
                AddHandler .Fields.CabTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CabTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.CabTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                'Build Type:
                AddHandler .Fields.BuildTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.BuildTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.BuildTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                'End Client:
                AddHandler .Fields.EndClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.EndClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.EndClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                'Start Date From:
                AddHandler .Fields.StartDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.StartDateFromFilterDatePicker_ValueChanged
                ' Each date picker subscribes ValueChanged and Leave separately, for the From and
                ' To ends of both the start and completion ranges.
                AddHandler .Fields.StartDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.StartDateFromFilterDatePicker_Leave
                AddHandler .Fields.StartDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                'Start Date To:
                AddHandler .Fields.StartDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.StartDateToFilterDatePicker_ValueChanged
                AddHandler .Fields.StartDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.StartDateToFilterDatePicker_Leave
                AddHandler .Fields.StartDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                'Completion Date From:
                AddHandler .Fields.CompletionDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.CompletionDateFromFilterDatePicker_ValueChanged
                AddHandler .Fields.CompletionDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.CompletionDateFromFilterDatePicker_Leave
                AddHandler .Fields.CompletionDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                'Completion Date To:
                AddHandler .Fields.CompletionDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.CompletionDateToFilterDatePicker_ValueChanged
                AddHandler .Fields.CompletionDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.CompletionDateToFilterDatePicker_Leave
                AddHandler .Fields.CompletionDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                'Quote No:
                AddHandler .Fields.QuoteNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.QuoteNoFilterTextBox_TextChanged
                ' Quote No is the last filter wired here and the last one in
                ' Configuration.ApplyInitialPermissions. A new filter needs its handlers added
                ' here and its permission added there.
                AddHandler .Fields.QuoteNoFilterTextBox.Leave, AddressOf .BusinessLogic.QuoteNoFilterTextBox_Leave
                AddHandler .Fields.QuoteNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With

        End Sub

    End Class

End Namespace
