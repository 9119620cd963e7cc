Namespace Silos.UnauthorisedSession
    ''' <summary>
    ''' Declares no members, so it holds no state or behaviour.
    ''' </summary>
    Public Class CacheExpiry

    End Class
End Namespace
