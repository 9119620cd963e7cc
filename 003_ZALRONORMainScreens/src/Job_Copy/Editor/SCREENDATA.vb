' Keeps module-wide cache entries for the copy-job editor and checks whether they can still be
' used. IsValid requires the main entry and checks it first, then checks each combo entry that is
' set. Each check asks the data layer whether the entry still exists and compares its expiry time,
' and any entry that fails is cleared.
Option Explicit On

Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers.RENNONOR

Namespace Job_Copy.Editor
 Friend Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property ClientIDComboBox_CACHEITEM As CacheItem
    Public Property JobByUIDComboBox_CACHEITEM As CacheItem
    Public Property ClientContactIDComboBox_CACHEITEM As CacheItem

    Function IsValid() As Boolean
        ' Without a main entry the data is never valid, whatever the combo entries hold.
        If CacheItem Is Nothing Then Return False

        ' Or does not short-circuit, so the expiry is read even when CacheExists fails; an expiry
        ' equal to Date.Now counts as expired.
        If Not DataLayer.Job_Editor.CacheExists(CacheItem.CacheItemID) Or
            CacheItem.ExpiryDateTime <= Date.Now() Then
            CacheItem = Nothing
            Return False
        End If
        ' A combo entry that is Nothing is skipped; checking stops at the first failure, leaving
        ' later entries uncleared.
        If Not ClientIDComboBox_CACHEITEM Is Nothing Then
            If Not DataLayer.Client_SimpleList.CacheExists(ClientIDComboBox_CACHEITEM.CacheItemID) Or
                ClientIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now() Then
                ClientIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If Not JobByUIDComboBox_CACHEITEM Is Nothing Then
            If Not DataLayer.DBUser_List.CacheExists(JobByUIDComboBox_CACHEITEM.CacheItemID) Or
                JobByUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now() Then
                JobByUIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If Not ClientContactIDComboBox_CACHEITEM Is Nothing Then
            If Not DataLayer.Contact_SimpleList.CacheExists(ClientContactIDComboBox_CACHEITEM.CacheItemID) Or
                ClientContactIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now() Then
                ClientContactIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' If we made it through all of that, then the cache must be valid.
        Return True
    End Function
End Module
End Namespace
