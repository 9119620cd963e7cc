' Holds one cache item for the current total stock grid data. IsValid returns True only while that
' item is set, still in its data layer cache and unexpired, and clears it otherwise.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Helpers.RENNONOR

Namespace Stock_Total.List
	Friend Module Grid_DATA

#Region "Cache Item"

		Public Property CacheItem() As CacheItem

		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then
				Return False
			End If
			If (Not (DataLayer.Movement_CurrentTotalStock.CacheExists(CacheItem.CacheItemID)) OrElse (CacheItem.ExpiryDateTime <= Date.Now)) Then
				CacheItem = Nothing
				Return False
			End If
			Return True
		End Function

#End Region

	End Module
End Namespace
