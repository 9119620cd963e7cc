Namespace Silos.DBUser_TwoFactorAccessCode
''' <summary>
''' Clears nothing: checking a code leaves every cached list in place.
''' </summary>
Public Class CacheExpiry

#Region " Methods "

    ''' <summary>
    ''' Expire all caches effected by this proc
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ExpireProcessRelatedCache()
    End Sub

#End Region

End Class
End Namespace
