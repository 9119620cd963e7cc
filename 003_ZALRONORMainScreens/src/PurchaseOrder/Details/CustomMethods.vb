' Recomputes a purchase order line's item quantity and line price from its batch columns whenever
' a cell in the line grid changes.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Main.Screens.PurchaseOrder.Shared
Imports RalnoRo.WinForms.Controls.Grids

Namespace PurchaseOrder.Details

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private _cfg As Configuration
        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function PurchaseOrderLineGrid_CellValueChanged(sender As Object, row As GridRow, column As GridColumn) As ZALRONOR.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                ' A batch size above zero is required before dividing by it below; zero or
                ' negative sizes clear the quantity and both prices instead.
                If row.Value(Fields.PurchaseOrderLineGrid_Columns.BatchSize) > 0 Then
                    row.Value(Fields.PurchaseOrderLineGrid_Columns.ItemQty) = row.Value(Fields.PurchaseOrderLineGrid_Columns.BatchQty) * row.Value(Fields.PurchaseOrderLineGrid_Columns.BatchSize)
                    ' Uses the ItemQty just written above, so order matters: BatchQty 3, BatchSize
                    ' 12, BatchPrice 24 gives ItemQty 36 and LinePrice (24 / 12) * 36 = 72.
                    row.Value(Fields.PurchaseOrderLineGrid_Columns.LinePrice) = (row.Value(Fields.PurchaseOrderLineGrid_Columns.BatchPrice) / row.Value(Fields.PurchaseOrderLineGrid_Columns.BatchSize)) * row.Value(Fields.PurchaseOrderLineGrid_Columns.ItemQty)
                Else
                    row.Value(Fields.PurchaseOrderLineGrid_Columns.ItemQty) = 0
                    row.Value(Fields.PurchaseOrderLineGrid_Columns.LinePrice) = 0
                    row.Value(Fields.PurchaseOrderLineGrid_Columns.BatchPrice) = 0
                End If
            End With
            ' Success is returned on both branches, so callers never see a failure from this
            ' recalculation.
            Return New ZALRONOR.Common.Structures.CustomMethodSuccess
        End Function

    End Class

End Namespace
