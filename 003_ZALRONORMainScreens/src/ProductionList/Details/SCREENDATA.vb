' Tracks the production list cache item behind the details screen and tells whether it is still
' present in the data layer cache and unexpired.
Namespace ProductionList.Details
Friend Module SCREENDATA

#Region "VARIABLES"

    Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

#End Region

#Region "FUNCTIONS"

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        End If
        If (Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheExists(CacheItem.CacheItemID)) _
            Or (CacheItem.ExpiryDateTime <= Date.Now) Then
                ' Clearing the stale item means later calls fail at the Nothing check until a new
                ' item is assigned.
                CacheItem = Nothing
                Return False
        End If
        Return True
    End Function

#End Region

End Module
End Namespace
