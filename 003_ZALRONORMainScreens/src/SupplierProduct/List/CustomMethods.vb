' Keeps at most one current supplier product per product: checking IsCurrent on a grid row clears
' IsCurrent on other rows with the same ProductID.
Imports ZALRONOR.Common.Structures

Namespace SupplierProduct.List
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    Friend Function Grid_CellValueChanged(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow, ByVal column As RalnoRo.WinForms.Controls.Grids.GridColumn) As ICustomMethodResult
        With _cfg.Fields
            ' Only a change to True starts the sweep, so unchecking a row leaves its product with
            ' no current row.
            If column.Equals(.Grid_Columns.IsCurrent) AndAlso CBool(row.Value(column)) Then
                Dim dr As DataRow
                For Each dr In .Grid.Data.Rows
                    ' A differing SupplierProductID skips the edited row itself. For example,
                    ' checking row B for product 7 clears row A for product 7.
                    If dr(Fields.Grid_Columns.SupplierProductID.ColumnName) <> row.Value(.Grid_Columns.SupplierProductID.ColumnName) AndAlso dr(Fields.Grid_Columns.ProductID.ColumnName) = row.Value(.Grid_Columns.ProductID.ColumnName) Then
                        dr(Fields.Grid_Columns.IsCurrent.ColumnName) = False
                    End If
                Next
            End If
        End With

        ' Success is returned in every case.
        Return New CustomMethodSuccess
    End Function
End Class
End Namespace
