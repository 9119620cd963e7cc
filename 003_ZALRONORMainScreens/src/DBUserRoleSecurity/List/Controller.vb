' Connects the grid, filter button and filter combo box events to their BusinessLogic handlers in
' the constructor, and keeps no state of its own. It needs config.Fields and config.BusinessLogic
' to exist already.
Namespace DBUserRoleSecurity.List
#Region "Controller Class"
Public Class Controller

  Public Sub New(ByVal config As Configuration)

    With config
      AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
      AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
      'Filters
      AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
      AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
      AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
      AddHandler .Fields.UserRoleIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.UserRoleIDFilterComboBox_SelectedValueChanged
      ' Pressing Enter in either filter combo box runs the same handler as the filter button.
      AddHandler .Fields.UserRoleIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.SecurityGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SecurityGroupIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.SecurityGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
    End With
  End Sub

End Class
#End Region
End Namespace
