Namespace Silos.SQLUser_Missing
    ''' <summary>
    ''' The item type of SQLUser_Missing's cache list.
    ''' </summary>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem
    End Class
End Namespace
