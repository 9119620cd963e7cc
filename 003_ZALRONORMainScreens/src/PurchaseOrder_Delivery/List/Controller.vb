' Connects the list screen's controls to BusinessLogic handlers when constructed and keeps no
' state of its own. It reads Fields and BusinessLogic from the configuration, so both must exist
' first. Configuration.Initialise creates the Controller after them and only once. Pressing Enter
' in any of the four filter controls runs the same handler as the Filter button.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures


Namespace PurchaseOrder_Delivery.List
Public Class Controller

    ''' <summary>
    ''' Every AddHandler here adds a subscription that this class never removes. Building a second
    ''' Controller on the same Fields would therefore make each handler run twice per event.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

        With config

#Region " Links - Controls & Functions  "

            ' Tab switches go to BusinessLogic.TabChanged, which is separate from the Refresh path
            ' in Configuration.
            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
            ' Parent and child rows have separate double-click handlers.
            AddHandler .Fields.Grid.ChildRowDoubleClick, AddressOf .BusinessLogic.Grid_ChildRowDoubleClick

            'Filter
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            'Main Filters
            AddHandler .Fields.SupplierIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SupplierIDFilterComboBox_SelectedValueChanged
            ' Enter in the supplier combo runs the filter as if the Filter button were clicked.
            AddHandler .Fields.SupplierIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' The text and date filters each have a change handler and a Leave handler, while the
            ' supplier combo has only a value-changed handler.
            AddHandler .Fields.PurchaseOrderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.PurchaseOrderNoFilterTextBox_TextChanged
            AddHandler .Fields.PurchaseOrderNoFilterTextBox.Leave, AddressOf .BusinessLogic.PurchaseOrderNoFilterTextBox_Leave
            AddHandler .Fields.PurchaseOrderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.DeliveryFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DeliveryFromDateFilterDatePicker_ValueChanged
            AddHandler .Fields.DeliveryFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DeliveryFromDateFilterDatePicker_Leave
            AddHandler .Fields.DeliveryFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.DeliveryToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DeliveryToDateFilterDatePicker_ValueChanged
            AddHandler .Fields.DeliveryToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DeliveryToDateFilterDatePicker_Leave
            AddHandler .Fields.DeliveryToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

#End Region

        End With

    End Sub


End Class
End Namespace
