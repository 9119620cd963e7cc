' Connects the screen's control events to the matching BusinessLogic handlers, and does so only in
' its constructor. Configuration builds it after Fields and BusinessLogic, so both exist when the
' handlers are attached. Because each handler is bound to the BusinessLogic instance that exists
' at construction, that instance receives every event afterward. Pressing Enter in any filter
' combo box or date picker runs the same handler as clicking the filter button, so filtering can
' start from the keyboard.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants


Namespace Timesheet.List
    Public Class Controller

        Public Sub New(ByVal config As Configuration)

            With config

                'Tabs
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                'Buttons
                AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click

                'Grid
                AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                ' Routes the grid's button clicks, changes, focus loss, cell edits, editor setup
                ' and row clicks to business logic for saving and permission handling.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
                AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
                AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged
                AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
                AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

                'FilterPanel
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' Each filter combo box has its own selection-changed handler, while the Enter key
                ' on each one shares FilterButton_Click.
                AddHandler .Fields.TeamMemberUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamMemberUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.TeamMemberUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.JobIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.JobIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ItemTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ItemTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ItemTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' Both date pickers handle value changes and focus loss separately, so business
                ' logic can react both while a date is being edited and after focus leaves.
                AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
                AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
                AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
                AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
                AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With

        End Sub

    End Class

End Namespace
