' Runs the stock-move stored procedure for one product between two stock locations and returns its
' outcome as a ProcResult. The API instance keeps the database credentials. Execute builds the six
' parameters, opens a connection and executes the procedure. It copies the ProductID output into
' ReturnValue and gathers server info messages through Proc_InfoMessage into a builder that
' becomes the result's Information. Finalise receives the start ticks and any caught exception.
' The RENNONOR busy-indicator hooks are shown and hidden around the call.
Namespace Silos.Movement_StockMove

    Public Class API

#Region "Declarations"
        Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials
        ''' <summary>
        ''' Shared state between Execute and Proc_InfoMessage. A new builder is created at the start
        ''' of each database attempt and handed to the result afterwards.
        ''' </summary>
        Dim _infoMessage As System.Text.StringBuilder
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)
        Friend Property CacheName As String = "Movement_StockMove"
        ''' <summary>
        ''' True only when exactly one cached item carries the given CacheItemID. No match returns
        ''' False, and so do two items that both have id 5.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property
#End Region

        Sub New(ByVal appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

#Region "Execute"
        ''' <summary>
        ''' Every argument is optional and defaults to Nothing. Exceptions raised while opening the
        ''' connection or running the procedure are caught and passed to Finalise rather than
        ''' rethrown, so callers inspect the returned ProcResult instead of catching.
        ''' </summary>
        Public Function Execute(Optional ByVal FromStockLocationID As System.Nullable(Of Int32) = Nothing, Optional ByVal Notes As String = Nothing, Optional ByVal ProductID As System.Nullable(Of Int32) = Nothing, Optional ByVal ProductOptionID As System.Nullable(Of Int32) = Nothing, Optional ByVal StockQty As System.Nullable(Of Decimal) = Nothing, Optional ByVal ToStockLocationID As System.Nullable(Of Int32) = Nothing) As ZALRONOR.Common.DAL.Framework.ProcResult

            Dim procResult As ZALRONOR.Common.DAL.Framework.ProcResult
            Dim sqlParams As New List(Of SqlClient.SqlParameter)
            Dim username As String = Nothing

            ' Stamped before any work, so activity is recorded even when the call later fails.
            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = System.DateTime.Now

            Try
                ' Add parameters to the list of SQL Parameters.
                sqlParams.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("FromStockLocationID", SqlDbType.Int, ParameterDirection.Input, FromStockLocationID))
                sqlParams.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
                ' ProductID is the only InputOutput parameter here, and its value after execution
                ' becomes ReturnValue.
                sqlParams.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.InputOutput, ProductID))
                sqlParams.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProductOptionID", SqlDbType.Int, ParameterDirection.Input, ProductOptionID))
                sqlParams.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockQty", SqlDbType.Decimal, ParameterDirection.Input, StockQty))
                sqlParams.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("ToStockLocationID", SqlDbType.Int, ParameterDirection.Input, ToStockLocationID))

                ' Create the DAL Instance.
                procResult = New Framework.ProcResult With {
                                .ProcName = "usp_ProcessMovement_StockMove",
                                .RootName = "Movement_StockMove",
                                .Parameters = sqlParams,
                                .ProcType = Constants.Enums.ProcType.PROCESS,
                                .PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                             }

                ' Initialise the connection and proc
                ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim webconn As New Framework.Connection
                Dim cmd As New SqlClient.SqlCommand
                ' Taken before the connection opens, so the duration given to Finalise includes
                ' connection time.
                Dim startTicks As Long = DateTime.Now.Ticks
                Try
                    _infoMessage = New Text.StringBuilder

                    ' Set up the connection to the appropriate database.
                    webconn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password)

                    ' set up the parameters for the SQL command
                    cmd.Connection = webconn.Conn : cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessMovement_StockMove)
                    cmd.CommandText = procResult.ProcName : cmd.Parameters.AddRange(sqlParams.ToArray())

                    ' Then execute the procedure
                    ' Attached just before execution so that messages printed by the procedure are
                    ' collected into the fresh builder.
                    AddHandler cmd.Connection.InfoMessage, New SqlClient.SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)
                    ' Runs the procedure for its side effects only. No result set is read, just
                    ' output parameters and info messages.
                    cmd.ExecuteNonQuery()

                    ' Process the return value(s)
                    If cmd.Parameters("@ProductID").Value Is DBNull.Value Then procResult.ReturnValue = Nothing Else procResult.ReturnValue = cmd.Parameters("@ProductID").Value

                    procResult.Finalise(username, startTicks)

                Catch ex As SqlClient.SqlException
                    procResult.Finalise(username, startTicks, , , ex)
                Catch ex As Exception
                    procResult.Finalise(username, startTicks, , ex)
                Finally
                    ' Close the connection
                    procResult.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    CacheExpiry.ExpireProcessRelatedCache()
                    If webconn IsNot Nothing Then webconn.CloseConn()
                    webconn.Dispose()
                    cmd.Dispose()
                End Try

                ' Returned inside the outer Try, so the hourglass is hidden only after the result
                ' is complete.
                Return procResult

            Finally
                ' The Finally clears the indicator on every exit from Execute, including
                ' exceptions thrown while building parameters.
                ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Appends each server message on its own line. It relies on Execute having created a fresh
        ''' _infoMessage before attaching this handler.
        ''' </summary>
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub


#End Region

    End Class

    Public Class CacheExpiry
        Public Shared Sub ExpireProcessRelatedCache()
        End Sub
    End Class

End Namespace
