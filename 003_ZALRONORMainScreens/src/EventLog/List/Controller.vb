' Connects the list screen's grid and filter controls to BusinessLogic handlers in its constructor
' and keeps no state of its own. It reads Fields and BusinessLogic through the Configuration, so
' both must exist before it is built, which Configuration.Initialise ensures by creating them
' first.
Imports RalnoRo.WinForms.Interfaces

Namespace EventLog.List

	Public Class Controller

		''' <summary>
		''' Each AddHandler adds one more subscription, so building a second Controller over the
		''' same Fields would make every handler run twice.
		''' </summary>
		Public Sub New(ByVal config As Configuration)
			With config

				' GRID
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

				' FILTERS
				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

				AddHandler .Fields.EventDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.EventDateFilterDatePicker_ValueChanged
				AddHandler .Fields.EventDateFilterDatePicker.Leave, AddressOf .BusinessLogic.EventDateFilterDatePicker_Leave
				' Pressing Enter in the date picker, the four filter combo boxes or the search
				' text box calls FilterButton_Click, the same handler as the Filter button.
				AddHandler .Fields.EventDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.FilterEventStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterEventStatusIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.FilterEventStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.SchedulerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SchedulerIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.SchedulerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.ScheduleIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ScheduleIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ScheduleIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.JobIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.JobIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				' The checkbox has only a toggle handler, so Enter on it is not routed to the
				' filter.
				AddHandler .Fields.IsScheduledFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsScheduledFilterCheckBox_ToggleStateChanged

				AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
				AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			End With
		End Sub

	End Class

End Namespace
