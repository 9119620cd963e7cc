' Runs the usp_ProcessJob_CreateFromQuote stored procedure to create a job from a quote, and
' returns the outcome as a ProcResult instead of throwing. Execute builds the parameters and opens
' a connection. While the procedure runs, Proc_InfoMessage collects the server's info messages
' into a shared StringBuilder field, and afterwards the QuoteID parameter is read back as the
' return value. Every call, whether it succeeds or fails, ends by clearing the related caches
' through CacheExpiry and closing the connection. The hourglass callback is shown before the
' database work and hidden in an outer Finally.
Imports ZALRONOR.Common.Helpers

Namespace Silos.Job_CreateFromQuote

    Public Class API

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' Execute resets this at the start of each call and Proc_InfoMessage fills it, so after a
        ''' call it holds only that call's server messages, which Execute hands to
        ''' result.Information.
        ''' </summary>
        Private _infoMessage As System.Text.StringBuilder

#Region " ===== Cache Related Items ===== "

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "Job_CreateFromQuote"
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one entry has this ID; no match and two matches both give
                ' False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional JobByUID As Integer? = Nothing,
                                Optional JobID As Integer? = Nothing,
                                Optional QuoteID As Integer? = Nothing,
                                Optional StartDate As Date? = Nothing) As Framework.ProcResult

            Dim parameters As New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)

            Dim paramMessageOutput As String = Nothing

            ' Recorded before any database work, so a call that fails still counts as activity.
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("JobByUID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, JobByUID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("JobID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, JobID))
                ' QuoteID is InputOutput: whatever value the procedure leaves in it is read back
                ' after execution as the call's ReturnValue.
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("QuoteID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.InputOutput, QuoteID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("StartDate", System.Data.SqlDbType.Date, System.Data.ParameterDirection.Input, StartDate))

                Dim result As New Framework.ProcResult With {
                .ProcName = "usp_ProcessJob_CreateFromQuote",
                .RootName = "Job_CreateFromQuote",
                .Parameters = parameters,
                .ProcType = Constants.Enums.ProcType.PROCESS,
                .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                }
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New Framework.Connection
                Dim cmd As New System.Data.SqlClient.SqlCommand
                ' Start time in ticks, passed to Finalise on each of the three paths, whichever
                ' way the call ends.
                Dim CurrentActionStartTicks = Date.Now.Ticks
                Try
                    _infoMessage = New System.Text.StringBuilder
                    conn.OpenConn(_appDbCredentials.Server,
                              _appDbCredentials.Database,
                              _appDbCredentials.UserName,
                              _appDbCredentials.Password)

                    cmd.Connection = conn.Conn
                    cmd.CommandType = System.Data.CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessJob_CreateFromQuote)
                    cmd.CommandText = result.ProcName

                    cmd.Parameters.AddRange(parameters.ToArray)

                    ' Attached just before execution and removed in the Finally, so messages
                    ' raised by this procedure land in _infoMessage.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Me.Proc_InfoMessage
                    cmd.ExecuteNonQuery()

                    ' The lookup uses the '@' name, so it relies on CreateParameter naming the
                    ' parameter that way. A NULL output becomes Nothing, because converting DBNull
                    ' with CType would throw.
                    If cmd.Parameters("@QuoteID").Value Is DBNull.Value Then
                        result.ReturnValue = Nothing
                    Else
                        result.ReturnValue = CType(cmd.Parameters("@QuoteID").Value, Integer?)
                    End If

                    result.Finalise(paramMessageOutput, CurrentActionStartTicks, Nothing, Nothing, Nothing)
                Catch sqlex As System.Data.SqlClient.SqlException
                    result.Finalise(paramMessageOutput, CurrentActionStartTicks, Nothing, Nothing, sqlex)
                Catch ex As Exception
                    result.Finalise(paramMessageOutput, CurrentActionStartTicks, Nothing, ex, Nothing)
                Finally
                    result.Information = _infoMessage
                    If (cmd.Connection IsNot Nothing) Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Me.Proc_InfoMessage
                    End If
                    ' Runs whether or not the procedure succeeded, so cached job, quote and stock
                    ' data is dropped even after a failed call.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    cmd.Dispose()
                End Try
                Return result

            Finally
                ' Paired with ShowDALHourGlass above, and placed in the outer Finally so it runs
                ' on every exit from Execute.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Handler for the connection's InfoMessage event; it appends each server message as its
        ''' own line.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As System.Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class
End Namespace
