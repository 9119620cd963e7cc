Namespace Silos.Config_UpdateScript
    ''' <summary>
    ''' The item type of Config_UpdateScript's cache list.
    ''' </summary>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem
    End Class
End Namespace
