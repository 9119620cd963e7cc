' Connects the supplier list screen's control events to BusinessLogic handlers when constructed,
' reading both from the configuration passed in. Handlers are attached only here, and
' Configuration creates the Controller once. Pressing Enter in the supplier type or search filter
' runs the same handler as the filter button, so all three apply the filter in the same way.
Imports RalnoRo.WinForms

Namespace Supplier.List


Public Class Controller

    Public Sub New(config As Configuration)

        With config


            AddHandler .Fields.AddSupplierButton.Click, AddressOf .BusinessLogic.ADDSUPPLIERBUTTON_Click

            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick


            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            AddHandler .Fields.SupplierTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SupplierTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.SupplierTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
            AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged


        End With

    End Sub


End Class
End Namespace
