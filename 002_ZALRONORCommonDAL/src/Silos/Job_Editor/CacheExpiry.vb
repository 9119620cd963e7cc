' Declares an empty class for the Job_Editor silo.
Namespace Silos.Job_Editor
    Public Class CacheExpiry
    End Class
End Namespace
