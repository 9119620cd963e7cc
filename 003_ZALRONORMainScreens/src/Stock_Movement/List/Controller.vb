' Connects the screen's controls to the business logic. On construction it subscribes
' BusinessLogic handlers to tab changes, the four filter panel buttons and the change events of
' every filter input. Each combo box, date picker and text box also routes EnterKeyPressed to
' FilterButton_Click, so pressing Enter in that filter runs the same path as clicking Filter. The
' class keeps no state and relies on Configuration having built Fields and BusinessLogic before it
' is constructed.
Imports ZALRONOR.Main.Helpers
Imports ZALRONOR.Main
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes

Namespace Stock_Movement.List


''' <summary>
''' Holds no fields; its only effect is the subscriptions made in the constructor.
''' </summary>
Public Class Controller

	''' <summary>
	''' Handlers are added and never removed here, so a second Controller built on the same config
	''' would make each event run its handler twice. Configuration creates one only when none
	''' exists.
	''' </summary>
	Public Sub New(ByVal config As Configuration)
		With config
			' Tabs
			AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

			' Search Panel
			AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
			' The clear, collapse and expand buttons each have their own handler, unlike the Enter
			' key routes below, which all share the Filter handler.
			AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
			AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
			AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
			' Each combo box pairs a value change handler with an Enter route to the Filter click
			' handler.
			AddHandler .Fields.StockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockLocationIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.StockLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.ProductIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.ProductIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.MovementTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MovementTypeIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.MovementTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			' Date pickers and text boxes also handle Leave alongside their value or text change,
			' so the business logic sees leaving the control separately from editing it.
			AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
			AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
			AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
			AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
			AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.StockTakeNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.StockTakeNoFilterTextBox_TextChanged
            AddHandler .Fields.StockTakeNoFilterTextBox.Leave, AddressOf .BusinessLogic.StockTakeNoFilterTextBox_Leave
            AddHandler .Fields.StockTakeNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ProductionListNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.ProductionListNoFilterTextBox_TextChanged
            AddHandler .Fields.ProductionListNoFilterTextBox.Leave, AddressOf .BusinessLogic.ProductionListNoFilterTextBox_Leave
            AddHandler .Fields.ProductionListNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.PurchaseOrderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.PurchaseOrderNoFilterTextBox_TextChanged
            AddHandler .Fields.PurchaseOrderNoFilterTextBox.Leave, AddressOf .BusinessLogic.PurchaseOrderNoFilterTextBox_Leave
            AddHandler .Fields.PurchaseOrderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' The check box is the one filter with no Enter route; only its toggle state change is
            ' handled.
            AddHandler .Fields.IsCurrentFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsCurrentFilterCheckBox_ToggleStateChanged

		End With
	End Sub

End Class


End Namespace
