' Keeps one shared cache item for the error log editor and lets callers check that it is still
' usable.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers


Namespace ErrorLog.Editor

    Module SCREENDATA

        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            ' An expiry equal to the current time counts as expired, and clearing the item makes
            ' every later check return False straight away.
            If Not RENNONOR.DataLayer.ErrorLog.CacheExists(CacheItem.CacheItemID) _
                Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function

    End Module

End Namespace
