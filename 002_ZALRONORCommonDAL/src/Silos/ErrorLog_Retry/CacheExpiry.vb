' Empties the ErrorLog cache item list held by RENNONOR.DataLayer, dropping its cached entries.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.ErrorLog_Retry

	Public Class CacheExpiry

		Public Shared Sub ExpireProcessRelatedCache()

			RENNONOR.DataLayer.ErrorLog.CacheItemList.Clear()

		End Sub

	End Class

End Namespace
