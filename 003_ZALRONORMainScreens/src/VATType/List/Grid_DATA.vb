' Holds one module-wide cached item and checks that it still exists and is unexpired, discarding
' it otherwise so later checks fail at once.
Imports ZALRONOR.Common.DAL.Silos
Namespace VATType.List
Module Grid_DATA

	Public Property CacheItem As Common.DAL.Framework.CacheItem

	Public Function IsValid() As Boolean
		If CacheItem Is Nothing Then Return False

		If Not Common.Helpers.RENNONOR.DataLayer.VATType.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
			CacheItem = Nothing
			Return False
		End If

		Return True
	End Function

End Module
End Namespace
