' Keeps module-level cached-data references for the stock allocation available list: one for the
' grid and four for the filter panel's product type, product, client and job lists. A caller
' stores a CacheItem through a property and calls IsValid before reusing it. IsValid checks that
' the data layer still holds that cache ID and that the item has not expired. Because these are
' modules, the stored items are shared by every caller in the process. IsValid sets a stale item
' to Nothing so that later calls see it as absent.
Namespace StockAllocation_Available.List

Friend Module Grid_DATA

    ''' <summary>
    ''' Stays Nothing until a caller assigns it, and IsValid resets it to Nothing once its cache is
    ''' gone or expired.
    ''' </summary>
    Private _CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

    Public Property CacheItem() As ZALRONOR.Common.DAL.Framework.CacheItem
        Get
            Return _CacheItem
        End Get
        Set(ByVal value As ZALRONOR.Common.DAL.Framework.CacheItem)
            _CacheItem = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when an item is held, the list data layer still reports its CacheItemID,
    ''' and its expiry is strictly later than now.
    ''' </summary>
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheExists(CacheItem.CacheItemID) _
        Or CacheItem.ExpiryDateTime <= Date.Now Then
            ' After this, the next call returns False at the Nothing check without asking the data
            ' layer again.
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module


End Namespace

Namespace StockAllocation_Available.List
  
Friend Module FILTER_PANEL_DATA

    Private _ProductTypeID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property ProductTypeID_CACHEITEM() As ZALRONOR.Common.DAL.Framework.CacheItem
        Get
            Return _ProductTypeID_CACHEITEM
        End Get
        Set(ByVal value As ZALRONOR.Common.DAL.Framework.CacheItem)
            _ProductTypeID_CACHEITEM = value
        End Set
    End Property

    Private _ProductID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property ProductID_CACHEITEM() As ZALRONOR.Common.DAL.Framework.CacheItem
        Get
            Return _ProductID_CACHEITEM
        End Get
        Set(ByVal value As ZALRONOR.Common.DAL.Framework.CacheItem)
            _ProductID_CACHEITEM = value
        End Set
    End Property

    Private _ClientID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property ClientID_CACHEITEM() As ZALRONOR.Common.DAL.Framework.CacheItem
        Get
            Return _ClientID_CACHEITEM
        End Get
        Set(ByVal value As ZALRONOR.Common.DAL.Framework.CacheItem)
            _ClientID_CACHEITEM = value
        End Set
    End Property

    Private _JobID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property JobID_CACHEITEM() As ZALRONOR.Common.DAL.Framework.CacheItem
        Get
            Return _JobID_CACHEITEM
        End Get
        Set(ByVal value As ZALRONOR.Common.DAL.Framework.CacheItem)
            _JobID_CACHEITEM = value
        End Set
    End Property

    ''' <summary>
    ''' Checks the filters in order (product type, product, client, job) and returns False at the
    ''' first failure, so that call does not clear a stale item later in the order.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean

    
        ' A filter whose combo box is not ReadWrite for the current user is skipped, so its cache
        ' item may be Nothing or expired without making the panel invalid.
        If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType _
 = RalnoRo.WinForms.Security.PermissionType.ReadWrite Then
            If ProductTypeID_CACHEITEM Is Nothing Then
                Return False
            End If

            ' Each filter is checked against its own data layer cache, not the grid's.
            If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductType.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) _
        Or ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ProductTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If


        If fields.ProductIDFilterComboBox.ControlPermissions.CurrentPermissionType _
 = RalnoRo.WinForms.Security.PermissionType.ReadWrite Then
            If ProductID_CACHEITEM Is Nothing Then
                Return False
            End If

            If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductID_CACHEITEM.CacheItemID) _
        Or ProductID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ProductID_CACHEITEM = Nothing
                Return False
            End If
        End If


        If fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType _
 = RalnoRo.WinForms.Security.PermissionType.ReadWrite Then
            If ClientID_CACHEITEM Is Nothing Then
                Return False
            End If

            If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) _
        Or ClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ClientID_CACHEITEM = Nothing
                Return False
            End If
        End If


        If fields.JobIDFilterComboBox.ControlPermissions.CurrentPermissionType _
 = RalnoRo.WinForms.Security.PermissionType.ReadWrite Then
            If JobID_CACHEITEM Is Nothing Then
                Return False
            End If

            If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheExists(JobID_CACHEITEM.CacheItemID) _
        Or JobID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                JobID_CACHEITEM = Nothing
                Return False
            End If
        End If


        ' This line is reached only when every ReadWrite filter holds a live, unexpired cache
        ' item.
        Return True

    End Function
End Module

End Namespace
