' Connects the screen's controls to their handlers, so that tab changes, grid clicks, filter
' buttons and edits to each filter control all run methods on the screen's BusinessLogic. The
' Controller keeps no state of its own: all its work happens in its constructor, and afterwards
' the subscriptions live on the controls in Fields. Configuration.Initialise builds Fields,
' DataBinder and BusinessLogic before it creates this object, and it creates it only once.
Namespace PurchaseOrderAnalysis.List

    Public Class Controller

        ''' <summary>
        ''' Needs config.Fields and config.BusinessLogic to be set already, or the AddHandler lines
        ''' fail on Nothing. Making a second Controller for the same Configuration would attach
        ''' every handler again, so each event would then run its handler twice.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            With config

                ' Tabs
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                ' Grids
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                ' Filter Panel buttons
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                ' Configuration.SetContentPanelVisibility sets the collapse button's modal
                ' permission to Modal when content shows and to NoClearance when it does not, so
                ' the behaviour behind this click depends on that permission state.
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' Filter Panel text box
                AddHandler .Fields.PurchaseOrderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.PurchaseOrderNoFilterTextBox_TextChanged
                AddHandler .Fields.PurchaseOrderNoFilterTextBox.Leave, AddressOf .BusinessLogic.PurchaseOrderNoFilterTextBox_Leave
                ' Enter in the text box goes to the same handler as the Filter button, so pressing
                ' Enter in a filter runs the filter just as a click would. The combo boxes and
                ' date pickers below follow the same pattern.
                AddHandler .Fields.PurchaseOrderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' Filter Panel combobox
                AddHandler .Fields.SupplierIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SupplierIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.SupplierIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' Filter Panel ProductTypeIDFilter control.
                AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' Filter Panel ProductIDFilter control.
                AddHandler .Fields.ProductIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProductIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' Filter Panel date pickers.
                AddHandler .Fields.OrderFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.OrderFromDateFilterDatePicker_ValueChanged
                ' Each date picker gets a Leave handler as well as a ValueChanged handler, as the
                ' purchase order text box does, while the combo boxes only react to
                ' SelectedValueChanged.
                AddHandler .Fields.OrderFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.OrderFromDateFilterDatePicker_Leave
                AddHandler .Fields.OrderFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.OrderToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.OrderToDateFilterDatePicker_ValueChanged
                AddHandler .Fields.OrderToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.OrderToDateFilterDatePicker_Leave
                AddHandler .Fields.OrderToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.DeliveryFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DeliveryFromDateFilterDatePicker_ValueChanged
                AddHandler .Fields.DeliveryFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DeliveryFromDateFilterDatePicker_Leave
                AddHandler .Fields.DeliveryFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.DeliveryToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DeliveryToDateFilterDatePicker_ValueChanged
                AddHandler .Fields.DeliveryToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DeliveryToDateFilterDatePicker_Leave
                AddHandler .Fields.DeliveryToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' Filter Panel combobox
                AddHandler .Fields.OrderStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OrderStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.OrderStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With

        End Sub

    End Class

End Namespace
