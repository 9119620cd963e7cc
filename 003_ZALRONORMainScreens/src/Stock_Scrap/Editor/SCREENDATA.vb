' Holds the loaded current-stock row in a module-level property; IsValid clears it and returns
' False once its cache entry is gone or expired.
Namespace Stock_Scrap.Editor
    Module SCREENDATA

        Public Property CacheItem As Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If Not Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

    End Module

End Namespace
