Imports ZALRONOR.Common.Helpers

Namespace Silos.Supplier

  ''' <summary>
  ''' Clears every cached list whose rows carry supplier data (suppliers, supplier products, contacts and
  ''' purchase orders), so none serves rows from before a supplier save or delete.
  ''' </summary>
  Public Class CacheExpiry

    ''' <summary>
    ''' Keep this list in step with ExpireDeleteRelatedCache; the two are identical.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
      ' Each call empties one shared list on RENNONOR.DataLayer, so a lookup by id in that list
      ' finds nothing until it is filled again. The calls run one after another, not as one step,
      ' so another thread can see some lists already emptied while later ones still hold their
      ' entries.
      RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
      RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear()
      RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.Contact.CacheItemList.Clear()
      RENNONOR.DataLayer.Contact_SimpleList.CacheItemList.Clear()
      ' CommType_ByPurchaseOrder is cleared with the purchase order group because its entries are
      ' keyed by purchase order.
      RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
      ' The purchase order lists follow the contact lists; the order has no effect on the result,
      ' since each Clear is independent.
      RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
      ' Nineteen lists are emptied in all, ending with PurchaseOrderLine_Search.
      RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
    End Sub

    ''' <summary>
    ''' Runs the same nineteen Clear calls in the same order as the save path. A list added to only
    ''' one of the two subs would keep entries from before the other operation.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
      RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
      RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear()
      RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.Contact.CacheItemList.Clear()
      RENNONOR.DataLayer.Contact_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
      ' This is the last Clear; the sub returns nothing and takes no arguments.
      RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
    End Sub

  End Class

End Namespace
