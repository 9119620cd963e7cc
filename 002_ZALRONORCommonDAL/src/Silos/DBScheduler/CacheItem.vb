Namespace Silos.DBScheduler
    ''' <summary>
    ''' The item type of DBScheduler's cache list.
    ''' </summary>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem
    End Class
End Namespace
