Namespace Silos.DBScheduler
    ''' <summary>
    ''' Cache holder for DBScheduler: no read goes through it yet, and the cache expiry of other silos
    ''' empties its list with theirs.
    ''' </summary>
    Public Class API
        Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBScheduler"
        ''' <summary>
        ''' True only when exactly one cached item has this id; no match or a duplicate id both give
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property [CacheExists](ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(
                                    Function(item) item.CacheItemID = id).Count() = 1
            End Get
        End Property
        Public Sub New(ByVal appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
    End Class
End Namespace
