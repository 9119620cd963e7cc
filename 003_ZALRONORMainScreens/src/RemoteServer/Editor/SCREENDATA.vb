' Keeps a remote server editor's cached data in shared module properties, and IsValid clears
' whichever cache entry has expired or vanished. SpawnParameters carries an optional server ID and
' records whether one was supplied.
Imports System.Windows.Forms
Imports Telerik.WinControls
Imports Telerik.WinControls.Data
Imports Telerik.WinControls.Enumerations
Imports Telerik.WinControls.UI

Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Common.Extensions
Imports RalnoRo.WinForms.Common.UI.WinForms

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports ZALRONOR.Common.Helpers.RENNONOR.DataLayer
Imports ZALRONOR.Common.DAL.Framework

Namespace RemoteServer.Editor
	Module SCREENDATA

		Property CacheItem As CacheItem
		Property ServerTypeIDComboBox_CACHEITEM As CacheItem

		Function IsValid() As Boolean
			If CacheItem Is Nothing Then
				Return False
			End If
			' An expiry exactly equal to now counts as stale; clearing CacheItem makes later calls
			' fail at the Nothing check.
			If Not RENNONOR.DataLayer.RemoteServer.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			End If
			' The combo-box cache is optional, so Nothing here still passes.
			If Not (ServerTypeIDComboBox_CACHEITEM Is Nothing) Then
				If Not RENNONOR.DataLayer.RemoteServerType.CacheExists(ServerTypeIDComboBox_CACHEITEM.CacheItemID) Or ServerTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
					ServerTypeIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If
			Return True
		End Function

	End Module

	Public Class SpawnParameters
		Implements ISpawnParameters

		Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

		Private _RemoteServerID As Integer? = Nothing
		Public Property RemoteServerID As Integer?
			Get
				Return _RemoteServerID
			End Get
			Set(value As Integer?)
				_RemoteServerID = value
				' Assigning Nothing later leaves HasSpawnCallValue True; the flag only turns on.
				If value IsNot Nothing Then
					Me.HasSpawnCallValue = True
				End If
			End Set
		End Property

	End Class

End Namespace
