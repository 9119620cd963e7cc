' Holds the module-wide cache entries for the vehicle model grid and its manufacturer list.
' IsValid reports whether they are still usable, and it clears an entry that is missing or
' expired.
Imports ZALRONOR.Common.DTO

Namespace VehicleModel.List

	Module Grid_DATA
		Public Property CacheItem  As Common.DAL.Framework.CacheItem
		Public Property ManufacturerID_CACHEITEM  as Common.DAL.Framework.CacheItem
		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then Return False
			' Check the master object's cache
			If Not Common.Helpers.RENNONOR.DataLayer.VehicleModel.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			End If
			' Check manually added caches
				If ManufacturerID_CACHEITEM IsNot Nothing AndAlso (Not Common.Helpers.RENNONOR.DataLayer.Manufacturer.CacheExists(ManufacturerID_CACHEITEM.CacheItemID) OrElse ManufacturerID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
					ManufacturerID_CACHEITEM = Nothing
					Return False
				End If				
		
			Return True
		End Function
	End Module
End Namespace
