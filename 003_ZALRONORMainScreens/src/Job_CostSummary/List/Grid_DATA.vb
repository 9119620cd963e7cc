' Tracks the cache item holding the job cost summary grid data and reports whether it is still
' usable.
Imports ZALRONOR.Common

Namespace Job_CostSummary.List

    Module Grid_DATA

        Public Property CacheItem As DAL.Framework.CacheItem


#Region " IsValid "

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False

            If Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheExists(CacheItem.CacheItemID) = False OrElse
                CacheItem.ExpiryDateTime <= Date.Now Then
                ' Clearing the property makes later calls fail at the Nothing check until a new
                ' item is assigned.
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function

#End Region

    End Module

End Namespace
