' Keeps a credit line's quantity, unit price and line total consistent as the user edits any one
' of them, and drops the link to a purchase order line once the credit type is not stock related.
' Both handlers reach the controls through the configuration's Fields.
Option Explicit On

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms

Namespace PurchaseOrderCreditLine.Editor
  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private _cfg As ZALRONOR.Main.Screens.PurchaseOrderCreditLine.Editor.Configuration

    Friend Sub New(config As ZALRONOR.Main.Screens.PurchaseOrderCreditLine.Editor.Configuration)
      _cfg = config
    End Sub

    Friend Function CalcPrice(sender As Object, e As EventArgs) As ZALRONOR.Common.Structures.ICustomMethodResult
      Dim flds As Fields = _cfg.Fields
      If sender Is flds.CreditItemQtyTextBox Then
        'Adjust price
        If flds.CreditItemQtyTextBox.Value IsNot Nothing Then
          ' A unit price wins over an existing total: price 2.5 with quantity 4 gives a total of
          ' 10.
          If Not String.IsNullOrEmpty(CType(flds.CreditItemPriceTextBox.Value, String)) Then
            flds.CreditLinePriceTextBox.Value = flds.CreditItemPriceTextBox.Value * flds.CreditItemQtyTextBox.Value
          ElseIf flds.CreditLinePriceTextBox.Value IsNot Nothing AndAlso flds.CreditItemQtyTextBox.Value > 0 Then
            ' With no unit price, it is derived from the total, rounded to 4 places: total 10 over
            ' quantity 3 gives 3.3333. The quantity above zero check prevents division by zero.
            flds.CreditItemPriceTextBox.Value = Math.Round(CDec(flds.CreditLinePriceTextBox.Value / flds.CreditItemQtyTextBox.Value), 4)
          Else
            flds.CreditItemPriceTextBox.Value = Nothing
          End If
        End If
      ElseIf sender Is flds.CreditItemPriceTextBox Then
        'Adjust price
        If Not String.IsNullOrEmpty(CType(flds.CreditItemPriceTextBox.Value, String)) AndAlso flds.CreditItemQtyTextBox.Value IsNot Nothing Then
          flds.CreditLinePriceTextBox.Value = flds.CreditItemPriceTextBox.Value * flds.CreditItemQtyTextBox.Value
        Else
          ' A missing price or quantity empties the total rather than leaving a stale one.
          flds.CreditLinePriceTextBox.Value = Nothing
        End If
      ElseIf sender Is flds.CreditLinePriceTextBox Then
        'Adjust price
        If flds.CreditLinePriceTextBox.Value IsNot Nothing AndAlso flds.CreditItemQtyTextBox.Value IsNot Nothing AndAlso flds.CreditItemQtyTextBox.Value > 0 Then
          flds.CreditItemPriceTextBox.Value = Math.Round(CDec(flds.CreditLinePriceTextBox.Value / flds.CreditItemQtyTextBox.Value), 4)
        Else
          ' Quantity zero, negative or empty clears the unit price.
          flds.CreditItemPriceTextBox.Value = Nothing
        End If
      End If
      ' Runs after every call, even when the sender matched none of the three boxes.
      _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
      Return New CustomMethodSuccess
    End Function

    Friend Function CreditTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ZALRONOR.Common.Structures.ICustomMethodResult
      Dim flds As Fields = _cfg.Fields
      If flds.CreditTypeIDComboBox.SelectedValue = ZALRONOR.Common.DAL.Constants.Enums.CreditType.NotStockRelated Then
        ' The ID, its selector and the summary are cleared together so no part of the old order
        ' line link remains.
        flds.PurchaseOrderLineID = Nothing
        flds.PurchaseOrderLineIDSelector.Value = Nothing
        flds.OrderLineSummaryTextBox.Value = Nothing
      End If
      Return New CustomMethodSuccess
    End Function

  End Class
End Namespace
