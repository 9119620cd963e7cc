' Tracks cache entries for the error log list screen: Grid_DATA holds the grid's item and
' FILTER_PANEL_DATA holds the error-type filter's item, both in module fields shared by every
' caller. Each IsValid checks that the held item still exists in the data layer and has not
' expired, and clears it on failure.
#Region " Namespaces "

Imports ZALRONOR.Common
Imports ZALRONOR.Common.DataFields
Imports ZALRONOR.Common.Entities

Imports RalnoRo.WinForms.FormManager.Manager


#End Region

Namespace ErrorLog.List
    #Region " Grid_DATA "
    Friend Module Grid_DATA

        Private _CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property CacheItem() As ZALRONOR.Common.DAL.Framework.CacheItem
            Get
                Return _CacheItem
            End Get
            Set(ByVal value As ZALRONOR.Common.DAL.Framework.CacheItem)
                _CacheItem = value
            End Set
        End Property

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            Else
                ' Or evaluates both sides, so CacheExists runs even for an expired item, and an
                ' expiry equal to now counts as expired.
                If Not Helpers.RENNONOR.DataLayer.ErrorLog.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                    ' Once cleared, later checks fail at the Nothing test without another
                    ' data-layer lookup.
                    CacheItem = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

    End Module
    #End Region

    #Region " FILTER_PANEL_DATA "
    Friend Module FILTER_PANEL_DATA
        Private _ErrorTypeID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property ErrorTypeID_CACHEITEM() As ZALRONOR.Common.DAL.Framework.CacheItem
            Get
                Return _ErrorTypeID_CACHEITEM
            End Get
            Set(ByVal value As ZALRONOR.Common.DAL.Framework.CacheItem)
                _ErrorTypeID_CACHEITEM = value
            End Set
        End Property

        Public Function IsValid(ByVal fields As Fields) As Boolean

            ' Only a Read permission on the combo box triggers the check; any other permission
            ' returns True with the item unchecked.
            If fields.ErrorTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then
                If ErrorTypeID_CACHEITEM Is Nothing Then
                    Return False
                End If
                If Not Helpers.RENNONOR.DataLayer.ErrorType.CacheExists(ErrorTypeID_CACHEITEM.CacheItemID) Or ErrorTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ErrorTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function
    End Module
    #End Region

End Namespace
