Namespace Silos.DBUser_IsVerifyEmailPending
    ''' <summary>
    ''' The item type of DBUser_IsVerifyEmailPending's cache list.
    ''' </summary>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem
    End Class
End Namespace
