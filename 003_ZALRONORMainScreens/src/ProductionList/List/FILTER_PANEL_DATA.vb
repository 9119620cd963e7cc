' Holds cache handles for the three filter-panel lookup lists and decides whether they can all
' still be used. IsValid checks, in a fixed order, each filter whose combo box permission is View
' and skips the rest. It returns False at the first handle that is Nothing, no longer in its cache
' or expired. It clears a handle that fails the cache or expiry test, so later calls see Nothing.
Namespace ProductionList.List
  Module FILTER_PANEL_DATA

    Public Property ProductionListTypeID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property ClientID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property JobID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

    Public Function IsValid(ByVal fields As Fields) As Boolean
      If fields.ProductionListTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.View Then
        If ProductionListTypeID_CACHEITEM Is Nothing Then
          Return False
        Else
          ' A handle whose expiry equals Date.Now already counts as stale: expiry 10:00:00 checked
          ' at 10:00:00 fails.
          If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListType.CacheExists(ProductionListTypeID_CACHEITEM.CacheItemID) Or ProductionListTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
            ProductionListTypeID_CACHEITEM = Nothing
            Return False
          End If
        End If
      End If

      If fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.View Then
        If ClientID_CACHEITEM Is Nothing Then
          Return False
        Else
          If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) Or ClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
            ClientID_CACHEITEM = Nothing
            Return False
          End If
        End If
      End If

      If fields.JobIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.View Then
        If JobID_CACHEITEM Is Nothing Then
          Return False
        Else
          If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheExists(JobID_CACHEITEM.CacheItemID) Or JobID_CACHEITEM.ExpiryDateTime <= Date.Now Then
            JobID_CACHEITEM = Nothing
            Return False
          End If
        End If
      End If

      ' Also reached when no filter combo box has View permission, since then nothing is checked.
      Return True
    End Function

  End Module
End Namespace
