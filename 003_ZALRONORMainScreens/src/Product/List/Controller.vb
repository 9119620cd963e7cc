' Connects the screen's controls to BusinessLogic handlers in the constructor and keeps no state
' of its own. It reads config.Fields and config.BusinessLogic, so both must be built before a
' Controller is created. It never removes handlers, so creating a second Controller would run each
' handler twice.
Namespace Product.List
Public Class Controller
    Public Sub New(ByVal config As Configuration)
        With config
            'Tab control
            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

            'Add Product control
            AddHandler .Fields.AddProductButton.Click, AddressOf .BusinessLogic.ADDPRODUCTBUTTON_Click

            'Add Product selection control
            AddHandler .Fields.AddProductSelectionButton.Click, AddressOf .BusinessLogic.ADDPRODUCTSELECTIONBUTTON_Click

            'Grid control
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick


            'Screen controls
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            'Filter controls
            ' - ProductType
            AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
            ' Pressing Enter in the product type, supplier or search text filter runs the same
            ' FilterButton_Click handler as the Filter button. The two check boxes have no Enter
            ' handler.
            AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' - Supplier
            AddHandler .Fields.SupplierIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SupplierIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.SupplierIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' - IsConsumable
            AddHandler .Fields.IsConsumableFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsConsumableFilterCheckBox_ToggleStateChanged
            ' - DBSearchText
            AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
            AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' - IsActive
            AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged


        End With
    End Sub
End Class
End Namespace
