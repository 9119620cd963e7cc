Imports System.Collections.Concurrent

Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.SysDateTime
    ''' <summary>
    ''' A separate type from Silos.SysDate.CacheExpiry despite the shared name; it declares no
    ''' members and holds no state.
    ''' </summary>
    Public Class CacheExpiry

    End Class
End Namespace
