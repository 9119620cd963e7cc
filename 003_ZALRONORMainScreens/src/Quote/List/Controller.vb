' Connects the quote list screen's controls to handlers on BusinessLogic in a single constructor
' and keeps no state of its own. The constructor reads config.Fields and config.BusinessLogic, so
' both must already exist, which Configuration.Initialise ensures by creating them first. Enter in
' any filter control is routed to FilterButton_Click, so pressing Enter acts like clicking the
' filter button. Each construction adds the handlers again, so a second Controller for the same
' fields would make every event run its handler twice.
Namespace Quote.List

	Public Class Controller

		''' <summary>
		''' Handlers are bound to this configuration's BusinessLogic instance. Replacing that
		''' instance later would leave these events pointing at the old one.
		''' </summary>
		Sub New(ByVal config As Configuration)
			With config
				' Changing tabs goes through BusinessLogic rather than calling Refresh directly.
				AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
				AddHandler .Fields.AddQuoteButton.Click, AddressOf .BusinessLogic.ADDQUOTEBUTTON_Click

				' Grid button clicks and row double-clicks each get their own handler.
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

				'form level buttons
				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				' The clear, collapse and expand buttons each have their own handler. Only the
				' filter button shares its handler with the Enter key in the filters.
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

				'filters
				AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
				' The same pattern repeats for each filter: a change handler plus Enter routed to
				' the filter click.
				AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				' Text boxes and date pickers also get a Leave handler as well as a change
				' handler. Combo boxes get only SelectedValueChanged.
				AddHandler .Fields.QuoteNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.QuoteNoFilterTextBox_TextChanged
				AddHandler .Fields.QuoteNoFilterTextBox.Leave, AddressOf .BusinessLogic.QuoteNoFilterTextBox_Leave
				AddHandler .Fields.QuoteNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.QuoteByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.QuoteByUIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.QuoteByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.QuoteStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.QuoteStatusIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.QuoteStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.ManufacturerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufacturerIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ManufacturerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.VehicleModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.VehicleModelIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.VehicleModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.ProductionYearFilterTextBox.TextChanged, AddressOf .BusinessLogic.ProductionYearFilterTextBox_TextChanged
				AddHandler .Fields.ProductionYearFilterTextBox.Leave, AddressOf .BusinessLogic.ProductionYearFilterTextBox_Leave
				AddHandler .Fields.ProductionYearFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.CabTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CabTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.CabTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.BuildTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.BuildTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.BuildTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.EndClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.EndClientIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.EndClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				' Date pickers raise ValueChanged instead of TextChanged, so their change handlers
				' hang off that event.
				AddHandler .Fields.QuoteDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.QuoteDateFromFilterDatePicker_ValueChanged
				AddHandler .Fields.QuoteDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.QuoteDateFromFilterDatePicker_Leave
				AddHandler .Fields.QuoteDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.QuoteDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.QuoteDateToFilterDatePicker_ValueChanged
				AddHandler .Fields.QuoteDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.QuoteDateToFilterDatePicker_Leave
				AddHandler .Fields.QuoteDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			End With
		End Sub

	End Class

End Namespace
