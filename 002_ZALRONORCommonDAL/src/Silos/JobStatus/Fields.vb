' Holds the job status column names as public module-level strings.
Namespace Silos.JobStatus
    Public Module Fields

        Public JOBSTATUSID As String = "JOBSTATUSID"
        Public JOBSTATUSNAME As String = "JOBSTATUSNAME"

    End Module
End Namespace
