' Keeps one shared cache item and reports whether it is still usable, discarding it when stale.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers.RENNONOR.DataLayer

Namespace RemoteServer.List
Module Grid_DATA

    Public Property CacheItem As CacheItem

#Region " IsValid "

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        ElseIf Not Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.RemoteServer.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            ' Clearing it here makes later calls return False at once, without querying the data
            ' layer.
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If

    End Function

#End Region

End Module
End Namespace
