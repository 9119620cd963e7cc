' Clears the cached lists of the DBScheduleJob and EventLog_DeploymentList silos so their next
' reads go back to the database.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.EventLog_Complete

Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()

        RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_DeploymentList.CacheItemList.Clear()

    End Sub

End Class

End Namespace
