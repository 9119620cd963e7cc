' Routes the purchase order details screen's user actions (tab changes, button clicks, grid edits,
' filter selections, and text or date changes) into the screen's business-logic handlers. The
' Configuration passed in supplies both sides: Fields holds the controls and BusinessLogic holds
' the handler methods, so both must exist before the controller is built. The class keeps no state
' of its own. After construction, each control event goes straight to its handler in
' BusinessLogic.
Imports ZALRONOR.Main
Imports ZALRONOR.Main.Screens.PurchaseOrder.Details.Configuration

Namespace PurchaseOrder.Details
    Public Class Controller
        ''' <summary>
        ''' Each call subscribes every event once; building a second Controller over the same
        ''' Configuration attaches the handlers again, so each event would then run its handler
        ''' twice.
        ''' </summary>
        Public Sub New(config As Configuration)

            With config
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                ' This cancel button and the purchase order line cancel button below share
                ' CancelButton_Click, so any change to that handler affects both.
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.PurchaseOrderLineSaveButton.Click, AddressOf .BusinessLogic.PurchaseOrderLineSaveButton_Click
                AddHandler .Fields.PurchaseOrderLineCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.AddPurchaseOrderButton.Click, AddressOf .BusinessLogic.ADDPURCHASEORDERBUTTON_Click
                AddHandler .Fields.CancelPurchaseOrderButton.Click, AddressOf .BusinessLogic.CancelPurchaseOrderButton_Click
                AddHandler .Fields.PendingPurchaseOrderButton.Click, AddressOf .BusinessLogic.PendingPurchaseOrderButton_Click
                AddHandler .Fields.EditPurchaseOrder_ProcessButton.Click, AddressOf .BusinessLogic.EDITPURCHASEORDER_PROCESSBUTTON_Click
                AddHandler .Fields.PurchaseOrderLine_AddPurchaseOrderLineButton.Click, AddressOf .BusinessLogic.PURCHASEORDERLINE_ADDPURCHASEORDERLINEBUTTON_Click
                AddHandler .Fields.PurchaseOrderLine_AddProductButton.Click, AddressOf .BusinessLogic.PURCHASEORDERLINE_ADDPRODUCTBUTTON_Click
                AddHandler .Fields.PurchaseOrderLine_UpdateSupplierPricesButton.Click, AddressOf .BusinessLogic.PurchaseOrderLine_UpdateSupplierPricesButton_Click
                AddHandler .Fields.PurchaseOrderLine_ViewSupplierProductButton.Click, AddressOf .BusinessLogic.PURCHASEORDERLINE_VIEWSUPPLIERPRODUCTBUTTON_Click
                AddHandler .Fields.PurchaseOrderLine_Delivery_ViewStock_MovementButton.Click, AddressOf .BusinessLogic.PURCHASEORDERLINE_DELIVERY_VIEWSTOCK_MOVEMENTBUTTON_Click
                AddHandler .Fields.PurchaseOrderCreditLine_AddPurchaseOrderCreditLineButton.Click, AddressOf .BusinessLogic.PURCHASEORDERCREDITLINE_ADDPURCHASEORDERCREDITLINEBUTTON_Click
                ' The line grid's own events report button clicks, grid changes, cell edits and
                ' row clicks, each to a separate handler.
                AddHandler .Fields.PurchaseOrderLineGrid.ButtonClick, AddressOf .BusinessLogic.PurchaseOrderLineGrid_ButtonClick
                AddHandler .Fields.PurchaseOrderLineGrid.GridChanged, AddressOf .BusinessLogic.PurchaseOrderLineGrid_GridChanged
                ' The grid is cast to System.Windows.Forms.Control to reach the standard Leave
                ' event, which fires when focus moves off the grid; CType throws at run time if
                ' the field's object is not a Control.
                AddHandler CType(.Fields.PurchaseOrderLineGrid, System.Windows.Forms.Control).Leave, AddressOf .BusinessLogic.PurchaseOrderLineGrid_Leave
                AddHandler .Fields.PurchaseOrderLineGrid.CellValueChanged, AddressOf .BusinessLogic.PurchaseOrderLineGrid_CellValueChanged
                AddHandler .Fields.PurchaseOrderLineGrid.RowClick, AddressOf .BusinessLogic.PurchaseOrderLineGrid_RowClick
                AddHandler .Fields.PurchaseOrderLineGrid.RowDoubleClick, AddressOf .BusinessLogic.PurchaseOrderLineGrid_RowDoubleClick
                AddHandler .Fields.PurchaseOrderCreditLineGrid.ButtonClick, AddressOf .BusinessLogic.PurchaseOrderCreditLineGrid_ButtonClick
                AddHandler .Fields.PurchaseOrderCreditLineGrid.RowDoubleClick, AddressOf .BusinessLogic.PurchaseOrderCreditLineGrid_RowDoubleClick
                ' A new selection in either stock allocation filter, or in the delivery status
                ' filter below, reaches its own handler through SelectedValueChanged.
                AddHandler .Fields.StockAllocation_JobIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockAllocation_JobIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.StockAllocation_ProductIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockAllocation_ProductIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox_SelectedValueChanged
                ' The field is cast to the decimal masked text box to subscribe its TextChanged
                ' event; as with the grid, CType throws if the object has another type.
                AddHandler CType(.Fields.DeliveryExcVATTextBox, RalnoRo.WinForms.Controls.TextBoxes.MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.DeliveryExcVATTextBox_TextChanged
                ' Both notes boxes and the scheduled delivery picker report every change, so their
                ' handlers run on each text edit or date value change.
                AddHandler .Fields.PrivateNotesTextBox.TextChanged, AddressOf .BusinessLogic.PrivateNotesTextBox_TextChanged
                AddHandler .Fields.PublicNotesTextBox.TextChanged, AddressOf .BusinessLogic.PublicNotesTextBox_TextChanged
                AddHandler .Fields.ScheduledDeliveryDateTimeDateTimePicker.ValueChanged, AddressOf .BusinessLogic.ScheduledDeliveryDateTimeDateTimePicker_ValueChanged
            End With
        End Sub
    End Class
End Namespace
