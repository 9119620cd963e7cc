Namespace PurchaseOrderCreditLine.Editor

  Partial Public Class BusinessLogic

    ''' <summary>
    ''' The screen state RefreshState applies: Add without a credit line ID, Edit with one; the
    ''' cancelled and pending flags of the loaded line; a credit line tied to an order line counts
    ''' as stock related (its quantity comes from that line); and whether the chosen credit type is
    ''' "Not Stock Related".
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Return New State(Not .PurchaseOrderCreditLineID.HasValue,
                         .CreditTypeIDComboBox.SelectedValue IsNot Nothing AndAlso CInt(.CreditTypeIDComboBox.SelectedValue) = ZALRONOR.Common.DAL.Constants.Enums.CreditType.NotStockRelated,
                         .PurchaseOrderCreditLineID.HasValue,
                         .IsCancelled.GetValueOrDefault(),
                         .IsPending.GetValueOrDefault(),
                         .PurchaseOrderLineID.HasValue)
      End With
    End Function

  End Class

End Namespace
