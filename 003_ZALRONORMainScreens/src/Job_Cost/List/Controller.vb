' Attaches the screen's control events to BusinessLogic handlers as soon as Configuration creates
' this object. That requires Fields and BusinessLogic to exist already. Tab changes, the four
' filter panel buttons and each filter combo box's value change all get their own handler.
Namespace Job_Cost.List

	Public Class Controller

		Public Sub New(config As Configuration)
			With config
				AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

				AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
				' Pressing Enter in any filter combo box calls FilterButton_Click directly,
				' without the Enabled-permission check that Alt+F makes.
				AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.JobIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.JobIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.CostTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CostTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.CostTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			End With
		End Sub

	End Class

End Namespace
