Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers


Namespace Silos.DBProcData
    ''' <summary>
    ''' Runs usp_System_GetDBProcData once, keeps the result in CacheItemList, and hands each caller
    ''' a filtered copy of it, never the cached item.
    ''' </summary>
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBProcData"

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        ''' <summary>
        ''' A cache item exists when it is current (within the expiry date-time)
        ''' </summary>
        ''' <param name="id">The CacheID to find - relates to the CacheItemID assigned by the Get method</param>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Compares against the CacheItemID that Get sets from Date.Now.Ticks at load time,
                ' and is true only when exactly one item carries that id.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property
        ''' <summary>
        ''' Searches the cache list.
        ''' If the cache item is expired it is removed.
        ''' If the cache item is not expired the latest item is used for caching
        ''' If the cache item does not exist, it is added to the cache if the stored proc runs successfully
        ''' </summary>
        Public Function [Get](Optional ProcID As Integer? = Nothing) As CacheItem
            Dim item As New CacheItem
            Dim instanceName As String = Nothing
            Try
                'remove all out of date cache items
                For takeIndex As Integer = 1 To CacheItemList.Count
                    Dim takenItem As CacheItem = Nothing
                    If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
                Next

                'get the latest in date cache item
                For Each validItem As CacheItem In (From genericItem As CacheItem In CacheItemList Order By genericItem.ExpiryDateTime Descending)
                    item = validItem
                    Exit For
                Next

                'if item.mastertable is nothing then the cache item has expired or it has never been set before
                'get from DB only if the ID is new
                If item.MasterData Is Nothing Then
                    ' Ticks gives a long id tied to load time, and CacheExists looks it up.
                    item.CacheItemID = Date.Now.Ticks
                    item.ProcName = "usp_System_GetDBProcData"
                    item.RootName = "DBProcData"

                    'set the proc timeout - for this autogen default to the project value or the sql connect timout if 0
                    item.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold

                    'if the config property is not set, then the timeout defaults to the sql default 30 secs
                    item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetDBProcData)

                    'if the config property is set to null then the item will not expire and will be cached for the IIS pool process lifetime
                    item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetDBProcData)

                    ' Nothing means no cap, because the check below is skipped.
                    item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetDBProcData)

                    'create instances of the database objects
                    Dim cn As New Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable

                    'get from db
                    Dim startTimer = DateTime.Now.Ticks
                    ' Each read of SQLParameters builds a new list, which is empty for this proc
                    ' because it takes no parameters.
                    item.Parameters = item.SQLParameters
                    Try
                        ' The hourglass is shown only when the database is hit, and the outer
                        ' Finally always hides it, including on the early Return.
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        cmd = New System.Data.SqlClient.SqlCommand() With {
                            .Connection = cn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = item.QueryTimeout,
                            .CommandText = item.ProcName
                        }
                        cmd.Parameters.AddRange(item.SQLParameters.ToArray)

                        da.SelectCommand = cmd
                        ' BeginLoadData suspends notifications, index upkeep and constraints
                        ' during Fill. EndLoadData checks them again and can throw into the
                        ' general Catch.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        Dim rowCount = dt.Rows.Count
                        ' Only a count strictly above MaxRows is flagged. With MaxRows 500 and 620
                        ' rows, the first 500 rows in result order are kept and IsMaxRows is set.
                        If item.MaxRows IsNot Nothing AndAlso rowCount > item.MaxRows Then
                            item.IsMaxRows = True
                            dt = dt.AsEnumerable().Take(item.MaxRows).CopyToDataTable()
                        End If
                        ' MasterData is set before Add, so only a fully loaded table enters the
                        ' cache. A failed load caches nothing, and the next call queries again.
                        item.MasterData = dt

                        'add to the collection
                        CacheItemList.Add(item)

                        'set the finalisation
                        item.Finalise(instanceName, startTimer, Nothing, Nothing, Nothing)
                    Catch ex As Data.SqlClient.SqlException
                        ' A SqlException goes in its own slot of Finalise, apart from other
                        ' exceptions.
                        item.Finalise(instanceName, startTimer, Nothing, Nothing, ex)
                    Catch ex As Exception
                        item.Finalise(instanceName, startTimer, Nothing, ex, Nothing)
                    Finally
                        ' This runs on success and failure alike, so the connection never stays
                        ' open.
                        If cn IsNot Nothing Then cn.CloseConn()
                        cn.Dispose()
                        da.Dispose()
                    End Try

                    'if the SP call failed - return the cache item prematurely to show the result
                    If Not item.Success Then Return item
                End If

                ' IsMaxRows stays on the cached item, so this callback also fires on every cache
                ' hit of a capped table.
                If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)

                'apply the requested parameters
                Return item.ApplyLinq(ProcID)
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class
    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' The proc takes no parameters, so this list is always empty.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim list As New List(Of SqlClient.SqlParameter)
                Return list
            End Get
        End Property

        Public Property ProcID As Nullable(Of Int32)

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim list As New List(Of SqlClient.SqlParameter)
                ' ProcID is used only for filtering in memory and is never sent to the database.
                list.Add(Helpers.ParameterHelper.CreateParameter("ProcID", SqlDbType.Int, ParameterDirection.Input, ProcID))
                list.AddRange(SQLParameters)
                Return list
            End Get
        End Property

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Copies to the cacheitem to a new instance and applied the paramters.
        ''' Resets the maxrows - it is immaterial at this stage
        ''' </summary>
        Public Function ApplyLinq(ProcID As Nullable(Of Int32)) As CacheItem
            ' The copy never shares MasterData with the cached item: it gets filtered rows, an
            ' empty clone or a full Copy.
            Dim item As New CacheItem With {
            .ProcID = ProcID,
            .CacheItemID = CacheItemID,
            .CacheExpiryMins = CacheExpiryMins,
            .ExpiryDateTime = ExpiryDateTime,
            .ProcName = ProcName,
            .RootName = RootName}


            'filter for each item in the list
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim filteredrows As IEnumerable(Of DataRow)
                Try
                    ' A ProcID of Nothing keeps every row. Otherwise only rows whose PROCID equals
                    ' it are kept, so ProcID 7 keeps rows with PROCID 7, and rows with a null
                    ' PROCID never match.
                    filteredrows = From row In MasterData Where _
                    item.ProcID Is Nothing OrElse (If(item.ProcID Is Nothing, False, (row.Field(Of Int32?)(Fields.PROCID) = item.ProcID))) _
                    Select row
                Catch ex As Exception
                    'it is likely that the schema has changed requiring code changes
                    Throw New Exception("Linq filtering exception for DBProcData", ex)
                End Try

                'cater for valid zero outcomes
                If filteredrows IsNot Nothing AndAlso filteredrows.Count > 0 Then
                    item.MasterData = filteredrows.CopyToDataTable
                Else
                    item.MasterData = MasterData.Clone 'empty table identical structure
                End If

            Else
                item.MasterData = MasterData.Copy
            End If
            Return item
        End Function
    End Class
End Namespace
Namespace Silos.DBProcData
    ''' <summary>
    ''' These are the column names used in Field lookups. Only PROCID is read in this file.
    ''' </summary>
    Public Module Fields
        Public CACHEEXPIRYMINS As String = "CACHEEXPIRYMINS"
        Public MAXROWS As String = "MAXROWS"
        Public PROCID As String = "PROCID"
        Public QUERYTIMEOUT As String = "QUERYTIMEOUT"
    End Module
End Namespace
Namespace Silos.DBProcData
    Public Class CacheExpiry

    End Class
End Namespace
