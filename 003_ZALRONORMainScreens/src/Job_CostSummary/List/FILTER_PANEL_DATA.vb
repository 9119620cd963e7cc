' Tracks the cached lookup lists behind the client and job status filter combo boxes and decides
' whether they can still be reused. IsValid checks only the combos whose current permission type
' is Read; for each such combo it needs a stored cache item whose cache entry still exists and
' whose expiry lies in the future. A stale item is cleared, so later calls fail until a new item
' is stored.
Imports ZALRONOR.Common

Namespace Job_CostSummary.List

    Module FILTER_PANEL_DATA

        Public Property ClientID_CACHEITEM As DAL.Framework.CacheItem

        Public Property JobStatusID_CACHEITEM As DAL.Framework.CacheItem


#Region " IsValid "

        Public Function IsValid(ByVal filterFields As Fields) As Boolean
            '
            ' Client ID
            '
            If filterFields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then
                If ClientID_CACHEITEM Is Nothing Then Return False

                ' An expiry equal to Date.Now already counts as expired, so an item expiring at
                ' 10:00 fails a check made at 10:00.
                If Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) = False OrElse
                    ClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            '
            ' Job Status ID
            '
            If filterFields.JobStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then
                If JobStatusID_CACHEITEM Is Nothing Then Return False

                If Helpers.RENNONOR.DataLayer.JobStatus.CacheExists(JobStatusID_CACHEITEM.CacheItemID) = False OrElse
                    JobStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    JobStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

#End Region

    End Module

End Namespace
