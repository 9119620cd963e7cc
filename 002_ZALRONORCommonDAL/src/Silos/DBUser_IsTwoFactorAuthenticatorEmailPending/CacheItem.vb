Namespace Silos.DBUser_IsTwoFactorAuthenticatorEmailPending
    ''' <summary>
    ''' The item type of DBUser_IsTwoFactorAuthenticatorEmailPending's cache list.
    ''' </summary>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem
    End Class
End Namespace
