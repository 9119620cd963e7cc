Namespace Job_CostSummary.List

	''' <summary>
	''' Controller keeps no fields; its constructor connects control events in config.Fields to
	''' handler methods on config.BusinessLogic, so events reach BusinessLogic directly with nothing
	''' in between.
	''' </summary>
	Public Class Controller

		''' <summary>
		''' Reads config.Fields and config.BusinessLogic, so both must be created before this
		''' constructor runs. Each instance adds its handlers once.
		''' </summary>
		Public Sub New(config As Configuration)
			' AddressOf binds each handler to the BusinessLogic object present now, so replacing
			' config.BusinessLogic later leaves these events on the old object, and building a
			' second Controller on the same config makes each handler run twice per event.
			With config
				AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
				' The Filter, Clear, Collapse and Expand buttons each get their own handler, but
				' FilterButton_Click also serves every EnterKeyPressed below, so a change to it
				' alters both paths.
				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

				' Every filter control pairs a change handler of its own with the shared Enter
				' handler.
				AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
				' Pressing Enter in any filter control runs the same handler as the Filter button.
				AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.JobStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobStatusIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.JobStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				' Each date picker gets three handlers in the same order: ValueChanged, Leave,
				' then EnterKeyPressed.
				AddHandler .Fields.JobStartDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.JobStartDateFromFilterDatePicker_ValueChanged
				' Date pickers also handle Leave as well as ValueChanged. The combo boxes handle
				' only SelectedValueChanged.
				AddHandler .Fields.JobStartDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.JobStartDateFromFilterDatePicker_Leave
				AddHandler .Fields.JobStartDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.JobStartDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.JobStartDateToFilterDatePicker_ValueChanged
				AddHandler .Fields.JobStartDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.JobStartDateToFilterDatePicker_Leave
				AddHandler .Fields.JobStartDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.JobCompletionDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.JobCompletionDateFromFilterDatePicker_ValueChanged
				AddHandler .Fields.JobCompletionDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.JobCompletionDateFromFilterDatePicker_Leave
				AddHandler .Fields.JobCompletionDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.JobCompletionDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.JobCompletionDateToFilterDatePicker_ValueChanged
				AddHandler .Fields.JobCompletionDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.JobCompletionDateToFilterDatePicker_Leave
				' A new filter control needs the same set of AddHandler lines; without them, its
				' edits reach no BusinessLogic handler.
				AddHandler .Fields.JobCompletionDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			End With
		End Sub
	End Class

End Namespace
