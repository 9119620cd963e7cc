Namespace Silos.TwoFactorDevice
    ''' <summary>
    ''' The item type of TwoFactorDevice's cache list.
    ''' </summary>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem
    End Class
End Namespace
