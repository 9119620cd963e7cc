' Keeps the shared cache item for the client list grid, and IsValid clears it and returns False
' when it is missing, gone from the Client_List cache or expired.
Imports ZALRONOR.Common

Namespace Client.List
Module Grid_DATA

#Region " Properties "

    Property CacheItem As Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        If Not Common.Helpers.RENNONOR.DataLayer.Client_List.CacheExists(CacheItem.CacheItemID) Or _
            CacheItem.ExpiryDateTime <= Date.Now() Then

            CacheItem = Nothing
            Return False

        End If

        Return True

    End Function

#End Region

End Module
End Namespace
