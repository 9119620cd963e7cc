Imports ZALRONOR.Common.DAL.Framework
Imports RalnoRo.WinForms.Security
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Silos

Namespace CabType.List
	Friend Module Grid_DATA
		Public Property CacheItem As CacheItem

		''' <summary>
		''' An expiry equal to now counts as expired; a stale item is dropped, so later calls return
		''' False at the first check.
		''' </summary>
		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then
				Return False
			End If

			' Cache of "data" is valid when the item id exists, and
			' there is still time left on the cache.
			If Not RENNONOR.DataLayer.CabType.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
				CacheItem = Nothing
				Return False
			Else
				Return True
			End If
		End Function
	End Module
End Namespace
