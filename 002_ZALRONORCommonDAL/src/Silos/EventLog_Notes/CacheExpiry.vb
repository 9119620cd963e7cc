' Clears, through Helpers.Extensions.Clear, the cached-item lists of the DBScheduleJob and
' EventLog_DeploymentList silos after each notes save.
Imports System.Collections.Concurrent

Namespace Silos.EventLog_Notes

Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()

        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.EventLog_DeploymentList.CacheItemList)

    End Sub

End Class

End Namespace
