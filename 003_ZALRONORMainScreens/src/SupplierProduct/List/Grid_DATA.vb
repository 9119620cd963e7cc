' Holds the cache entry for the supplier-product grid rows, plus entries for the three lookup
' lists, and reports whether all of them are still present and unexpired. Only the main entry is
' required. A lookup handle that is Nothing is skipped rather than treated as a failure, unlike
' the filter panel check. IsValid returns False at the first stale entry and clears just that
' handle, so the caller reloads and sets it again.
Option Explicit On
Option Strict On
Option Infer Off

Imports RalnoRo.WinForms.Controls.Base

Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Framework.Cache
Imports ZALRONOR.Common.DAL.Framework.Search
Imports ZALRONOR.Common.DataRows
Imports ZALRONOR.Common.DataViews
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Helpers.RENNONOR.DataLayer

Namespace SupplierProduct.List

    Module Grid_DATA

        ''' <summary>
        ''' The Main CacheItem
        ''' </summary>
        Public Property CacheItem As CacheItem

        Public Property SupplierID_CACHEITEM As CacheItem
        Public Property ProductTypeID_CACHEITEM As CacheItem
        Public Property ProductID_CACHEITEM As CacheItem

#Region "Validation Functions"

        ''' <summary>
        ''' Used to validate the Data is still loaded
        ''' </summary>
        ''' <returns>Boolean for if the Grid will need to Reloaded</returns>
        Public Function IsValid() As Boolean
            ' With no main entry the grid was never loaded or was invalidated, so a reload is
            ' signalled without examining the lookup handles.
            If CacheItem Is Nothing Then
                Return False
            Else
                ' The main entry counts as live only if the cache still holds its ID and its
                ' expiry is later than now. For example, an expiry one second in the past clears
                ' the handle and forces a reload.
                If Not (ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierProduct.CacheExists(CacheItem.CacheItemID) _
                        And Date.Compare(CacheItem.ExpiryDateTime, Date.Now) > 0) Then
                    CacheItem = Nothing
                    Return False
                End If
            End If

            ' Each lookup is checked only when set, and the same expiry rule applies as for the
            ' main entry.
            If SupplierID_CACHEITEM IsNot Nothing Then
                If Not (ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Supplier_SimpleList.CacheExists(SupplierID_CACHEITEM.CacheItemID) _
                        And Date.Compare(SupplierID_CACHEITEM.ExpiryDateTime, Date.Now) > 0) Then
                    SupplierID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If ProductTypeID_CACHEITEM IsNot Nothing Then
                If Not (ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductType.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) _
                        And Date.Compare(ProductTypeID_CACHEITEM.ExpiryDateTime, Date.Now) > 0) Then
                    ProductTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If ProductID_CACHEITEM IsNot Nothing Then
                If Not (ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductID_CACHEITEM.CacheItemID) _
                        And Date.Compare(ProductID_CACHEITEM.ExpiryDateTime, Date.Now) > 0) Then
                    ProductID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True
        End Function

#End Region

    End Module


End Namespace
