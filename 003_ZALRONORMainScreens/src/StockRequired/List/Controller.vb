' Connects the list screen's control events to BusinessLogic handlers, once, inside the
' constructor; the class keeps no state of its own. It reads Fields and BusinessLogic from the
' Configuration, so both must exist before it is built. Pressing Enter in any filter combo box
' goes to the same FilterButton_Click handler as the Filter button.
Imports ZALRONOR.Main.Screens.StockRequired.List

Namespace StockRequired.List
Public Class Controller

    ''' <summary>
    ''' Handlers are never removed here, so building a second Controller on the same Configuration
    ''' would run each handler twice per event.
    ''' </summary>
    Public Sub New(config As Configuration)

        With config

            ' Tab switches go to BusinessLogic.TabChanged.
            AddHandler .Fields.Tabs.TabChanged,
               AddressOf .BusinessLogic.TabChanged

            AddHandler .Fields.AddPurchaseOrderButton.Click, AddressOf .BusinessLogic.ADDPURCHASEORDERBUTTON_Click

            ' Grid button clicks and child-row double clicks are handled separately.
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.ChildRowDoubleClick, AddressOf .BusinessLogic.Grid_ChildRowDoubleClick

            ' The four filter-panel buttons each have their own handler: filter, clear, collapse
            ' and expand.
            AddHandler .Fields.FilterPanelFilterButton.Click,
                   AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.FilterPanelClearButton.Click,
                   AddressOf .BusinessLogic.ClearFilterButton_Click

            AddHandler .Fields.FilterPanelCollapseButton.Click,
                   AddressOf .BusinessLogic.CollapseFilterButton_Click

            AddHandler .Fields.FilterPanelExpandButton.Click,
                   AddressOf .BusinessLogic.ExpandFilterButton_Click

            ' Each combo box pairs a value-change handler with Enter routed to FilterButton_Click,
            ' so Enter applies the filters without the button.
            AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.ProductIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProductIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.SupplierIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SupplierIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.SupplierIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.JobIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.JobIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' The check boxes raise ToggleStateChanged rather than a value change, and have no
            ' Enter routing.
            AddHandler .Fields.IsConsumableFilterCheckBox.ToggleStateChanged,
                       AddressOf .BusinessLogic.IsConsumableFilterCheckBox_ToggleStateChanged

            AddHandler .Fields.IsPurchaseReqFilterCheckBox.ToggleStateChanged,
                       AddressOf .BusinessLogic.IsPurchaseReqFilterCheckBox_ToggleStateChanged

        End With


    End Sub

End Class
End Namespace
