' Connects the screen's controls to BusinessLogic handlers during construction, so the
' Configuration must already hold its Fields and BusinessLogic. No handlers are removed here,
' which is why Configuration builds this object only once.
Namespace ProductSelection.List
Public Class Controller
  Public Sub New(config As Configuration)
    With config
      AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
      AddHandler .Fields.AddProductSelectionButton.Click, AddressOf .BusinessLogic.ADDPRODUCTSELECTIONBUTTON_Click
      AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
      AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
      AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
      AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
      AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
      AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
      ' Pressing Enter in the search box runs the same handler as the Filter button.
      AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged
    End With
  End Sub
End Class
End Namespace
