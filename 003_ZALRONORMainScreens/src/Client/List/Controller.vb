' Connects the client list controls to their BusinessLogic handlers, once, when
' Configuration.Initialise creates the controller. It reads config.Fields and
' config.BusinessLogic, so both must already exist, which the creation order in Initialise
' ensures.
Imports RalnoRo.WinForms.Base

Namespace Client.List
	Public Class Controller
		Public Sub New(config As Configuration)
			With config
				AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
				AddHandler .Fields.AddClientButton.Click, AddressOf .BusinessLogic.ADDCLIENTBUTTON_Click

				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

				AddHandler .Fields.ClientTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientTypeIDFilterComboBox_SelectedValueChanged
				' Pressing Enter in either combo box or in the search box runs the same handler as
				' the Filter button.
				AddHandler .Fields.ClientTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.AccountManagerUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AccountManagerUIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.AccountManagerUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged
				' TextChanged fires on each keystroke, so the Filter button state and content
				' visibility update while the user types.
				AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
				AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			End With
		End Sub
	End Class
End Namespace
