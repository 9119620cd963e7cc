' Holds the cache item for the user list grid and reports whether it is still usable.
Option Explicit On
Option Strict On

Namespace DBUser.List
	Module Grid_DATA
		Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then
				Return False
			End If

			' A stale or evicted item is cleared, so later calls fail at the Nothing check.
			If ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			Else
				Return True
			End If

		End Function
	End Module
End Namespace
