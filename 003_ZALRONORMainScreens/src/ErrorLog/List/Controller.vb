' Connects the error-log screen's grid, buttons and filter controls to handler methods on
' BusinessLogic, all inside the Controller constructor. Configuration.Initialise builds Controller
' only after Fields and BusinessLogic exist, and only once, since each new Controller would add
' another set of handlers. Every filter control has a change handler. EnterKeyPressed on every
' filter except the IsError checkbox goes to FilterButton_Click, so pressing Enter in a filter
' follows the same path as clicking the Filter button.
Namespace ErrorLog.List
	Public Class Controller

		Public Sub New(config As Configuration)
			' The handlers are bound to this config's BusinessLogic instance, so the events reach
			' the same object that Configuration uses to refresh the grids.
			With config

				' Grid button clicks and row double-clicks are handled by BusinessLogic, not by
				' the grid itself.
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

				' The four filter-panel buttons (filter, clear, collapse, expand) each get their
				' own handler. Collapse and expand also change the panel's state.
				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
				' The combo box reacts to a change of selected value. Its Enter key runs the
				' filter like the button does.
				AddHandler .Fields.ErrorTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ErrorTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ErrorTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.ErrorNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.ErrorNoFilterTextBox_TextChanged
				' Leave handlers are attached only to the error number, version and date filters.
				' The user-name, web-user-name and search-text boxes have TextChanged and Enter
				' handlers only.
				AddHandler .Fields.ErrorNoFilterTextBox.Leave, AddressOf .BusinessLogic.ErrorNoFilterTextBox_Leave
				AddHandler .Fields.ErrorNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.UserNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.UserNameFilterTextBox_TextChanged
				AddHandler .Fields.UserNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.WebUserNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.WebUserNameFilterTextBox_TextChanged
				AddHandler .Fields.WebUserNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.MajorVersionFilterTextBox.TextChanged, AddressOf .BusinessLogic.MajorVersionFilterTextBox_TextChanged
				AddHandler .Fields.MajorVersionFilterTextBox.Leave, AddressOf .BusinessLogic.MajorVersionFilterTextBox_Leave
				AddHandler .Fields.MajorVersionFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.MinorVersionFilterTextBox.TextChanged, AddressOf .BusinessLogic.MinorVersionFilterTextBox_TextChanged
				AddHandler .Fields.MinorVersionFilterTextBox.Leave, AddressOf .BusinessLogic.MinorVersionFilterTextBox_Leave
				AddHandler .Fields.MinorVersionFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
				AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
				AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
				AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
				AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				' The IsError checkbox reacts to toggle changes and has no Enter binding, so it
				' never starts filtering by itself.
				AddHandler .Fields.IsErrorFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsErrorFilterCheckBox_ToggleStateChanged
				AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
				AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			End With
		End Sub
	End Class
End Namespace
