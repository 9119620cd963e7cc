' Keeps shared cache handles for the client, job and cost type filter lists and decides whether
' they can still be used. IsValid checks only combo boxes with UsePermission. A handle that is
' Nothing, gone from its data-layer cache, or expired at or before now is cleared, and the check
' ends with False.
Imports RENNONOR = ZALRONOR.Common.Helpers.RENNONOR
Imports DAL = ZALRONOR.Common.DAL

Namespace Job_Cost.List

    ''' <summary>
    ''' FILTER_PANEL_DATA
    ''' </summary>
    Friend Module FILTER_PANEL_DATA

        Public Property ClientID_CACHEITEM() As DAL.Framework.CacheItem
        Public Property JobID_CACHEITEM() As DAL.Framework.CacheItem
        Public Property CostTypeID_CACHEITEM() As DAL.Framework.CacheItem

        Public Function IsValid(fields As Fields) As Boolean

            ' A combo box without UsePermission is skipped, so its handle passes even if it is
            ' Nothing or stale.
            If fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.UsePermission Then

                If ClientID_CACHEITEM Is Nothing _
                OrElse Not RENNONOR.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) _
                OrElse ClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then

                    ' Returning here leaves the job and cost type handles unchecked on this call.
                    ClientID_CACHEITEM = Nothing
                    Return False

                End If

            End If
            If fields.JobIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.UsePermission Then

                If JobID_CACHEITEM Is Nothing _
                OrElse Not RENNONOR.DataLayer.Job_SimpleList.CacheExists(JobID_CACHEITEM.CacheItemID) _
                OrElse JobID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then

                    JobID_CACHEITEM = Nothing
                    Return False

                End If

            End If
            If fields.CostTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.UsePermission Then

                If CostTypeID_CACHEITEM Is Nothing _
                OrElse Not RENNONOR.DataLayer.CostType.CacheExists(CostTypeID_CACHEITEM.CacheItemID) _
                OrElse CostTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then

                    CostTypeID_CACHEITEM = Nothing
                    Return False

                End If

            End If

            ' Reached only when every permitted handle is present, cached and unexpired.
            Return True

        End Function

    End Module

End Namespace
