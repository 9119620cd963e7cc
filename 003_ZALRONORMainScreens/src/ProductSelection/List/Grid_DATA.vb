' Keeps one cached product-list item and reports whether it is still usable, dropping it once the
' data layer lacks it or it has expired.
Namespace ProductSelection.List
	Friend Module Grid_DATA
		Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then
				Return False
			Else
				' Or evaluates both sides, so ExpiryDateTime is read even when CacheExists already
				' returned False.
				If ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_List.CacheExists(CacheItem.CacheItemID) = False Or
					CacheItem.ExpiryDateTime <= DateTime.Now Then

					' The cache item has expired, clear it
					CacheItem = Nothing
					Return False
				Else
					Return True
				End If
			End If
		End Function
	End Module
End Namespace
