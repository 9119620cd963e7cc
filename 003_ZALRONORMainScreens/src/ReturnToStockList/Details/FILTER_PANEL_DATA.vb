' Holds a shared cached product-type item for the filter panel and checks whether it can still be
' used. The check applies only when the product-type filter combo box is read-only. In every other
' case it reports valid.
Imports System
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls

Namespace ReturnToStockList.Details
    Friend Module FILTER_PANEL_DATA

        ''' <summary>
        ''' Shared by every caller of this module and kept between calls until a failed check clears
        ''' it.
        ''' </summary>
        Public Property ProductTypeID_CACHEITEM() As Common.DAL.Framework.CacheItem

        Public Function IsValid(ByVal fields As Fields) As Boolean
            If (fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.READ_ONLY) Then
                If ProductTypeID_CACHEITEM Is Nothing Then Return False
                If (Not DataLayer.ProductType.CacheExists(ProductTypeID_CACHEITEM.CacheItemID)) _
                    Or (ProductTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                    ' Dropping the stale item means later read-only checks fail at the Nothing
                    ' test without asking the data layer.
                    ProductTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            Return True
        End Function

    End Module
End Namespace
