' Module-level cache of the loaded row and the target-job list, shared across this namespace, with
' a check that both are still current.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers

Namespace StockAllocation_Transfer.Editor
	Module SCREENDATA

		Public Property CacheItem As DAL.Framework.CacheItem
		Public Property ToJobIDComboBox_CACHEITEM As DAL.Framework.CacheItem

		''' <summary>
		''' Returns False when no row is cached, or when a cached item no longer exists or has
		''' expired; the stale item is cleared. A missing job list is not a failure.
		''' </summary>
		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then Return False

			' do CACHE CHECKS of independent, not-from-preceding screen
			If RENNONOR.DataLayer.StockAllocation_Available.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Now Then
				CacheItem = Nothing
				Return False
			End If

			If ToJobIDComboBox_CACHEITEM IsNot Nothing Then
				If RENNONOR.DataLayer.JobProduct_Required.CacheExists(ToJobIDComboBox_CACHEITEM.CacheItemID) = False Or ToJobIDComboBox_CACHEITEM.ExpiryDateTime <= Now Then
					ToJobIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If

			Return True

		End Function

	End Module

End Namespace
