' Fills in a default stock location on a production list item row once a product is entered there,
' reading the product's DEFAULTSTOCKLOCATIONID through the data layer. The configuration given to
' the constructor supplies the grid column objects that the cell-change handler compares against.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids

Namespace ProductionList.Details

    Public Class CustomMethods

        Inherits RalnoRo.WinForms.Base.CustomMethods

#Region " Constructors "

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Member Variables "

        Private _cfg As Configuration

#End Region

#Region " Public Methods "

        Friend Function ProductionListItemGrid_CellValueChanged(sender As Object, row As GridRow, column As GridColumn) As ICustomMethodResult

            With Me._cfg.Fields

                ' Runs only for a change in the product column with a product set and no stock
                ' location yet, so a location already on the row is never overwritten.
                If column Is .ProductionListItemGrid_Columns.ProductID AndAlso row.Value(.ProductionListItemGrid_Columns.ProductID) IsNot Nothing AndAlso row.Value(.ProductionListItemGrid_Columns.StockLocationID) Is Nothing Then

                    Dim c As DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.Product.Get(CType(row.Value(.ProductionListItemGrid_Columns.ProductID), System.Int32?))
                    If Not c.Success Then Return New CustomMethodError(c)
                    ' A failed lookup or anything other than one product row returns an error
                    ' result and leaves the row unchanged.
                    If Not c.IsSingleRow Then Return New CustomMethodDataError(c)

                    row.Value(.ProductionListItemGrid_Columns.StockLocationID) = c.Data.Rows(0).[Field](Of Int32?)(DAL.Silos.Product.Fields.DEFAULTSTOCKLOCATIONID)

                End If

            End With

            ' Also returned when the change needed no action.
            Return New CustomMethodSuccess

        End Function

#End Region

    End Class

End Namespace
