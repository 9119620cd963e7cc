' Tracks whether the cached data behind a list screen and its filter drop-downs can still be used.
' The cache item references live in modules, so one copy is shared by every caller in the process.
' Each IsValid check needs a stored item whose cache the data layer still holds and which has not
' expired. A stale item is dropped and False is returned so the caller can reload.
Imports ZALRONOR.Common

Namespace DBUserRoleSecurity.List

    #Region " Grid Data "

    Module Grid_DATA

        Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns False if no item is stored, if the data layer no longer holds its cache, or if
        ''' it has expired; an item expiring exactly now counts as expired.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            End If

            If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                ' With the reference cleared, later calls return False at the null check without
                ' asking the data layer again.
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

    End Module

    #End Region

    #Region " Filter Panel Data "

    Module FILTER_PANEL_DATA

        Public Property UserRoleID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
        Public Property SecurityGroupID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Only drop-downs whose permission is Enabled are checked, so a disabled combo box never
        ''' makes the panel invalid. The first failed check returns False and skips the rest.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean

            'UserRoleDropDown
            If fields.UserRoleIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then

                If UserRoleID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRole.CacheExists(UserRoleID_CACHEITEM.CacheItemID) Or UserRoleID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    UserRoleID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            'SecurityGroupDropDown
            If fields.SecurityGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then

                If SecurityGroupID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBSecurityGroup.CacheExists(SecurityGroupID_CACHEITEM.CacheItemID) Or SecurityGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    SecurityGroupID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            Return True

        End Function

    End Module

    #End Region

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        ''' <summary>
        ''' A new instance starts with no spawn call value.
        ''' </summary>
        Public Sub New()
            Me.HasSpawnCallValue = False
        End Sub

    End Class

End Namespace
