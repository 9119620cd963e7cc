' Field name strings for the Job_Editor silo, each equal to its own identifier.
Namespace Silos.Job_Editor
    Public Module Fields
        Public CLIENTCONTACTID As String = "CLIENTCONTACTID"
        Public CLIENTID As String = "CLIENTID"
        Public JOBBYUID As String = "JOBBYUID"
        Public JOBID As String = "JOBID"
    End Module
End Namespace
