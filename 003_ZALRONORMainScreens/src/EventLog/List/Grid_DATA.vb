' Holds module-level cache items for the event log list grid and its filter panel combo boxes, and
' checks whether each can still be reused. Both IsValid functions confirm that a held item still
' exists in its data-layer cache and has not reached its expiry time. Any item that fails is
' cleared, so later checks report invalid until a new item is assigned. SpawnParameters carries
' the spawn-call flag for the spawn-parameter interface.
Imports ZALRONOR.Common

Namespace EventLog.List

    Friend Module Grid_DATA

        ''' <summary>
        ''' Shared by every caller because it lives in a module; Nothing means no grid data is
        ''' cached.
        ''' </summary>
        Public Property CacheItem As DAL.Framework.CacheItem
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False

            ' VB's Or does not short-circuit, so both the existence and expiry tests run; an
            ' expiry equal to Date.Now already counts as expired.
            If Helpers.RENNONOR.DataLayer.EventLog_List.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                ' After clearing, later calls return False at the Nothing check without querying
                ' the cache.
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function

    End Module

    Friend Module FILTER_PANEL_DATA

        Public Property FilterEventStatusID_CACHEITEM As DAL.Framework.CacheItem
        Public Property SchedulerID_CACHEITEM As DAL.Framework.CacheItem
        Public Property ScheduleID_CACHEITEM As DAL.Framework.CacheItem
        Public Property JobID_CACHEITEM As DAL.Framework.CacheItem

        ''' <summary>
        ''' Only combo boxes whose current permission type is Lookup need a valid item. The first
        ''' failure returns False, leaving later items unchecked. With no Lookup fields, the result
        ''' is True.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean
            If fields.FilterEventStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Lookup Then
                If FilterEventStatusID_CACHEITEM Is Nothing Then Return False

                If Helpers.RENNONOR.DataLayer.EventStatus.CacheExists(FilterEventStatusID_CACHEITEM.CacheItemID) = False Or FilterEventStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    FilterEventStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.SchedulerIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Lookup Then
                If SchedulerID_CACHEITEM Is Nothing Then Return False

                If Helpers.RENNONOR.DataLayer.DBScheduler_List.CacheExists(SchedulerID_CACHEITEM.CacheItemID) = False Or SchedulerID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    SchedulerID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ScheduleIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Lookup Then
                If ScheduleID_CACHEITEM Is Nothing Then Return False

                If Helpers.RENNONOR.DataLayer.DBSchedule.CacheExists(ScheduleID_CACHEITEM.CacheItemID) = False Or ScheduleID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ScheduleID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.JobIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Lookup Then
                If JobID_CACHEITEM Is Nothing Then Return False

                If Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheExists(JobID_CACHEITEM.CacheItemID) = False Or JobID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    JobID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True
        End Function

    End Module

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Sub New()
            ' A new instance starts with no spawn-call value.
            HasSpawnCallValue = False
        End Sub

        Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    End Class

End Namespace
