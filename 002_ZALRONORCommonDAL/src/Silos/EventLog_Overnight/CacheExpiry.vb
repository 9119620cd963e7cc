' Empties the DBScheduleJob and EventLog_DeploymentList cache lists, and the overnight event-log
' Execute calls it after every run.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.EventLog_Overnight
  Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
      RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
      RENNONOR.DataLayer.EventLog_DeploymentList.CacheItemList.Clear()
    End Sub

  End Class

End Namespace
