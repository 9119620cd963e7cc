' Recalculates the purchase order line editor's quantity and price fields, held in the shared
' configuration, after a control changes. When the supplier product selection changes, it fetches
' that product's batch size and batch price through the data layer and copies them into the
' fields. A cleared selection zeroes the line price and item quantity and empties the batch
' values. It then recomputes the totals and returns a success, error or data-error result.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace PurchaseOrderLine.Editor
Public Class CustomMethods : Inherits RalnoRo.WinForms.Base.CustomMethods

    Private _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)

        _cfg = config

    End Sub

    ''' <summary>
    ''' The sender is matched by reference, so any other control skips the product lookup and only
    ''' recomputes totals.
    ''' </summary>
    Friend Function UpdateControls(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult

        With _cfg.Fields

            If sender Is .SupplierProductIDComboBox Then

                If .SupplierProductIDComboBox.SelectedValue IsNot Nothing Then

                    Dim _result As CacheItem = RENNONOR. _
                      DataLayer. _
                        SupplierProduct. _
                          Get(, , , , , , .SupplierProductIDComboBox.SelectedValue)

                    If Not _result.Success Then

                        Return New CustomMethodError(_result)

                    End If

                    ' Zero or several matching rows return a data error before any field is
                    ' changed.
                    If Not _result.IsSingleRow Then

                        Return New CustomMethodDataError(_result)

                    End If

                    Dim _batchSize As Integer? _
                      = _result.Data.Rows(0).Field(Of Integer?)(DAL.Silos.SupplierProduct.Fields.BATCHSIZE)
                    Dim _batchPrice As Decimal? _
                      = _result.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.SupplierProduct.Fields.BATCHPRICE)

                    .BatchPriceTextBox.Value = _batchPrice
                    .BatchSize = _batchSize
                    ' For example, 3 batches of size 12 give an item quantity of 36.
                    .ItemQtyTextBox.Value = .BatchQtyTextBox.Value * _batchSize

                Else

                    .LinePriceTextBox.Value = 0
                    .ItemQtyTextBox.Value = 0
                    .BatchSize = Nothing
                    .BatchPriceTextBox.Value = Nothing

                End If
            End If

            ' This runs for every sender; a batch price of 5.50 with 3 batches gives a line price
            ' of 16.50.
            If .BatchPriceTextBox.Value IsNot Nothing AndAlso .BatchQtyTextBox.Value IsNot Nothing Then
                .ItemQtyTextBox.Value = .BatchQtyTextBox.Value * .BatchSize
                .LinePriceTextBox.Value = .BatchPriceTextBox.Value * .BatchQtyTextBox.Value
            End If

        End With

        Return New CustomMethodSuccess

    End Function

End Class
End Namespace
