' Empties the shared DBScheduleJob cache list so that its next Get queries the database.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.DBScheduleJob_Reset

Public Class CacheExpiry

	Public Shared Sub ExpireProcessRelatedCache()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
	End Sub

End Class

End Namespace
