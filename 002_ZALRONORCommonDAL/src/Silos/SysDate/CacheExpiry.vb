Imports System.Collections.Concurrent

Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.SysDate
    ''' <summary>
    ''' Declares no members, so an instance holds no state and exposes only what Object provides.
    ''' </summary>
    Public Class CacheExpiry

    End Class
End Namespace
