' Holds module-level cache handles for the stocktake details screen, its filter panel, its item
' grid and its totals grid, and lets each of these check whether its cached data can still be
' reused. Each IsValid asks the matching data layer whether the cache entry still exists and
' compares its expiry with the current time. A stale handle is cleared, so the caller gets False
' and the handle reads Nothing afterwards. Because module members are shared, these handles last
' for the whole process, across every use of the screen.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Security


#Region "Screen (UserControl)"
Namespace Stocktake.Details

#Region "Screen"
    Module SCREENDATA

        ''' <summary>
        ''' Set to Nothing by IsValid once the cached entry has gone from the data layer or has
        ''' expired.
        ''' </summary>
        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean
            ' A missing handle means nothing has been cached yet, so the caller has to load the
            ' data.
            If CacheItem Is Nothing Then
                Return False
            Else
                ' Or evaluates both operands, so CacheExists is queried even for an item that has
                ' already expired. An expiry equal to the current time counts as stale: an expiry
                ' of 10:00:00 checked at 10:00:00 fails.
                If Not RENNONOR.DataLayer.StockTake.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                    ' Clearing the handle makes later calls return False at the Nothing check
                    ' without asking the data layer again.
                    CacheItem = Nothing
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

    End Module
#End Region

#Region "Filter_Panel"
    Module FILTER_PANEL_DATA

        ''' <summary>
        ''' Each handle belongs to one filter combo box and is checked against the data layer that
        ''' fills that combo.
        ''' </summary>
        Public Property StockLocationID_CACHEITEM As CacheItem
        Public Property ProductTypeID_CACHEITEM As CacheItem
        Public Property ProductID_CACHEITEM As CacheItem
        Public Property CountByUID_CACHEITEM As CacheItem

        ''' <summary>
        ''' Only lists whose combo box permission is Visible are checked, so a hidden combo's handle
        ''' is ignored even when it is Nothing. The method returns at the first failure, which
        ''' leaves the handles of later combos untouched even if they are stale too.
        ''' </summary>
        Public Function IsValid(screenFields As Fields) As Boolean
            If screenFields.StockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                ' A visible combo with no cached list means the filter panel needs reloading.
                If StockLocationID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.StockLocation.CacheExists(StockLocationID_CACHEITEM.CacheItemID) Or StockLocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    StockLocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If screenFields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If ProductTypeID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.ProductType.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) Or ProductTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProductTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If screenFields.ProductIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If ProductID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductID_CACHEITEM.CacheItemID) Or ProductID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProductID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If screenFields.CountByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If CountByUID_CACHEITEM Is Nothing Then Return False
                ' The count-by list is checked against the DBUser_List cache rather than a
                ' stocktake one.
                If Not RENNONOR.DataLayer.DBUser_List.CacheExists(CountByUID_CACHEITEM.CacheItemID) Or CountByUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    CountByUID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            Return True
        End Function

    End Module
#End Region

#Region "StocktakeItemGrid"
    Module StocktakeItemGrid_DATA

        Public Property CacheItem As CacheItem
        Public Property StockLocationID_CACHEITEM As CacheItem
        Public Property ProductTypeID_CACHEITEM As CacheItem
        Public Property ProductID_CACHEITEM As CacheItem
        Public Property ProductOptionID_CACHEITEM As CacheItem

        ''' <summary>
        ''' The grid's own cache entry is required, but each lookup handle is optional. A lookup
        ''' that is Nothing passes; only a lookup that is present but gone or expired fails and is
        ''' cleared.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            Else
                If Not RENNONOR.DataLayer.StocktakeItem.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                    CacheItem = Nothing
                    Return False
                Else
                    ' Lookups are checked only after the main entry has passed, in the fixed order
                    ' location, product type, product, product option.
                    If StockLocationID_CACHEITEM IsNot Nothing Then
                        If Not RENNONOR.DataLayer.StockLocation.CacheExists(StockLocationID_CACHEITEM.CacheItemID) Or StockLocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                            StockLocationID_CACHEITEM = Nothing
                            Return False
                        End If
                    End If
                    If ProductTypeID_CACHEITEM IsNot Nothing Then
                        If Not RENNONOR.DataLayer.ProductType.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) Or ProductTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                            ProductTypeID_CACHEITEM = Nothing
                            Return False
                        End If
                    End If
                    If ProductID_CACHEITEM IsNot Nothing Then
                        If Not RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductID_CACHEITEM.CacheItemID) Or ProductID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                            ProductID_CACHEITEM = Nothing
                            Return False
                        End If
                    End If
                    If ProductOptionID_CACHEITEM IsNot Nothing Then
                        If Not RENNONOR.DataLayer.ProductOption.CacheExists(ProductOptionID_CACHEITEM.CacheItemID) Or ProductOptionID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                            ProductOptionID_CACHEITEM = Nothing
                            Return False
                        End If
                    End If
                    Return True
                End If
            End If
        End Function

    End Module
#End Region

#Region "StocktakeItem_TotalsGrid"
    Module StocktakeItem_TotalsGrid_DATA

        Public Property CacheItem As CacheItem

        ''' <summary>
        ''' Works the same way as the screen-level check, but against the StocktakeItem_Totals data
        ''' layer.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            Else
                If Not RENNONOR.DataLayer.StocktakeItem_Totals.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                    CacheItem = Nothing
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

    End Module
#End Region

End Namespace
#End Region
