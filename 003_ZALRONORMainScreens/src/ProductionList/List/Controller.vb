' Connects the list screen's grid, filter buttons, filter combos, checkbox and date pickers to
' their handlers in BusinessLogic. It runs once per Configuration, because Initialise creates the
' controller only when it is null, so handlers are not added twice. Fields and BusinessLogic must
' already exist when it is built.
Option Strict On
Option Explicit On
Option Infer Off


Namespace ProductionList.List
Public Class Controller

    ''' <summary>
    ''' Each AddressOf binds to the BusinessLogic instance that exists now; a BusinessLogic created
    ''' later would not receive these events.
    ''' </summary>
    Sub New(ByVal config As Configuration)

        With config

            'Grid                        
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

            'Filter Panel Buttons
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            'Filter Panel Filters
            AddHandler .Fields.ProductionListTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductionListTypeIDFilterComboBox_SelectedValueChanged
            ' Pressing Enter in any filter combo or date picker runs the same handler as the
            ' Filter button.
            AddHandler .Fields.ProductionListTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.JobIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.JobIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.IsUnconfirmedFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsUnconfirmedFilterCheckBox_ToggleStateChanged


            'Filter Panel Date Pickers
            AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
            ' The date pickers are handled on Leave as well as on ValueChanged, so each has a
            ' handler when focus moves away.
            AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
            AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
            AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
            AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click


        End With
    End Sub

End Class
End Namespace
