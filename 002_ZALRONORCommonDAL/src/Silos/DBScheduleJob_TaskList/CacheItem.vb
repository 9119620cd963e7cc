Namespace Silos.DBScheduleJob_TaskList
    ''' <summary>
    ''' The item type of DBScheduleJob_TaskList's cache list.
    ''' </summary>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem
    End Class
End Namespace
