Namespace Silos.RemoteServer

''' <summary>
''' Save and Delete call these hooks from their Finally blocks, so anything added here runs after
''' every attempt, including attempts where the stored procedure failed.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Stubbed method allows for propogation of required expiry action into related cache siloes
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ExpireSaveRelatedCache()
        ' If required, this call may be made and added to manually by a developer to expire 
        ' RelatedCache siloes once related data may have been updated in this silo.
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.RemoteServer.CacheItemList.Clear()
    End Sub

    ''' <summary>
    ''' Stubbed method allows for propogation of required expiry action into related cache siloes
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ExpireDeleteRelatedCache()
        ' If required, this call may be made and added to manually by a developer to expire 
        ' RelatedCache siloes once related data may have been deleted from this silo.
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.RemoteServer.CacheItemList.Clear()
    End Sub

End Class

End Namespace
