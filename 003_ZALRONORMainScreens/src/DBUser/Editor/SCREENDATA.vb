' Holds the cached data that the DBUser editor screen shares, as one main cache item plus optional
' cache items for the team-role and user-role combo boxes. IsValid checks each one against its
' data layer and its expiry time, and clears any that are stale. SpawnParameters carries an
' optional DBUserID and raises a flag once a value is given.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Traits
Imports ZALRONOR.Common.Helpers

Namespace DBUser.Editor
	Module SCREENDATA
		Public Property CacheItem As CacheItem


    Public Property TeamRoleIDComboBox_CACHEITEM As CacheItem
    Public Property UserRoleIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Returns False at the first stale item and clears only that one, so items after it are not
    ''' checked on that call.
    ''' </summary>
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then
        Return False
      ElseIf Not RENNONOR.DataLayer.DBUser.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then 'worry about expiry date here, instead of with each usage of script
        CacheItem = Nothing
        Return False
      End If

      ' Combo-box caches are optional, so Nothing here passes the check.
      If Not TeamRoleIDComboBox_CACHEITEM Is Nothing Then
        If Not RENNONOR.DataLayer.TeamRole.CacheExists(TeamRoleIDComboBox_CACHEITEM.CacheItemID) Or TeamRoleIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
          TeamRoleIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If

      If Not UserRoleIDComboBox_CACHEITEM Is Nothing Then
        If Not RENNONOR.DataLayer.DBUserRole.CacheExists(UserRoleIDComboBox_CACHEITEM.CacheItemID) Or UserRoleIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
          UserRoleIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If

      Return True
    End Function
	End Module

	Public Class SpawnParameters
		Implements RalnoRo.WinForms.Interfaces.ISpawnParameters 'aways should inherit from this interface
		Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
		Private _DBUserID As System.Nullable(Of Integer) = Nothing

    Public Sub New()

    End Sub

    Public Property DBUserID As Integer?
      Get
        Return _DBUserID
      End Get
      Set(value As Integer?)
        _DBUserID = value
        ' The flag is only ever set True here, and assigning Nothing leaves it unchanged.
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property

	End Class
End Namespace
