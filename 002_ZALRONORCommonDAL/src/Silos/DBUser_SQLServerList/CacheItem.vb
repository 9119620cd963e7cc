Namespace Silos.DBUser_SQLServerList
    ''' <summary>
    ''' The item type of DBUser_SQLServerList's cache list.
    ''' </summary>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem
    End Class
End Namespace
