Namespace Silos.DBUser_SimpleList
    ''' <summary>
    ''' The item type of DBUser_SimpleList's cache list.
    ''' </summary>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem
    End Class
End Namespace
