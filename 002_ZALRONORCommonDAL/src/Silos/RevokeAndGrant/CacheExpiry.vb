Namespace Silos.RevokeAndGrant

''' <summary>
''' Execute calls this hook from its Finally block, so anything added here runs even when the
''' procedure failed.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Stubbed method allows for propagation of required expiry action into related cache siloes.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ExpireProcessRelatedCache()
        ' If required, this call may be made and added to manually by a developer to expire 
        ' RelatedCache siloes once related data may have been updated in this silo.
    End Sub

End Class

End Namespace
