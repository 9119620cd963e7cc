' Holds the SchedulerID field name as a public string that can be reassigned.
Namespace Silos.EventLog_DeploymentList

    Public Module Fields
        Public SCHEDULERID As String = "SCHEDULERID"
    End Module

End Namespace
