' Declares the job status CacheExpiry class, which has no members.
Namespace Silos.JobStatus
    Public Class CacheExpiry
    End Class
End Namespace
