Option Infer On
Option Strict On
Option Explicit On

Namespace Stock_Manage.List
    Friend Module Grid_DATA

        Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Evicted, expired or missing items all report False. Once cleared, this keeps returning
        ''' False until a new CacheItem is assigned.
        ''' </summary>
        Public Function IsValid() As Boolean
            ' If we don't have a cache item then we definintiely aren't valid.


            If CacheItem Is Nothing Then
                Return False
            End If

            ' Check to see if the cache item is still valid
            If (Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock.CacheExists(CacheItem.CacheItemID)) Or
                 (CacheItem.ExpiryDateTime <= DateTime.Now) Then
                ' The item is no longer in the cache or has expired
                ' We need to invalidate the cache item.

                CacheItem = Nothing
                ' An expiry equal to the current time already counts as expired.
                Return False
            Else
                Return True
            End If

        End Function

    End Module

End Namespace
