' Runs the quote-copy stored procedure once per Execute call, on a connection it opens and closes
' itself, and returns a ProcResult whose ReturnValue is the procedure's NewQuoteID output. Execute
' builds the seven parameters and opens the connection from the stored credentials. While the
' command runs, Proc_InfoMessage collects the SQL info messages into a per-call buffer, and
' Finalise records either success or the caught exception. Whatever the outcome, Execute then
' attaches the collected messages, empties the related silo caches through CacheExpiry and
' releases the connection and command.
Imports System.Text

Namespace Silos.Quote_Copy
    ''' <summary>
    ''' Copies a quote through usp_ProcessQuote_Copy, as a new quote number or a new version, and hands back
    ''' the new quote's id in the ProcResult's
    ''' ReturnValue.
    ''' </summary>
    Public Class API
        Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)
        Friend Property CacheName As String = "Quote_Copy"
        ''' <summary>
        ''' True only when exactly one cached item carries the given id, so both zero matches and
        ''' duplicate matches give False.
        ''' </summary>
        Default Public ReadOnly Property [CacheExists](ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(
                                    Function(item) item.CacheItemID = id).Count() = 1
            End Get
        End Property
        ''' <summary>
        ''' Holds the SQL info messages of the current Execute. It is replaced at the start of each
        ''' database attempt and copied into result.Information in the Finally block.
        ''' </summary>
        Private _infoMessage As StringBuilder
        Public Sub New(ByVal appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        ''' <summary>
        ''' Exceptions raised while building the parameters or the result are not caught here and
        ''' reach the caller, but the outer Finally still hides the hourglass.
        ''' </summary>
        Public Function Execute(Optional ByVal [ClientContactID] As Integer? = Nothing, Optional ByVal [ClientID] As Integer? = Nothing, Optional ByVal [IsNewQuoteNo] As Boolean? = Nothing, Optional ByVal [NewQuoteID] As Integer? = Nothing, Optional ByVal [QuoteByUID] As Integer? = Nothing, Optional ByVal [QuoteDate] As Date? = Nothing, Optional ByVal [QuoteID] As Integer? = Nothing) As ZALRONOR.Common.DAL.Framework.ProcResult
            Dim parameters As New List(Of SqlClient.SqlParameter)
            Dim errorMessage As String = Nothing

            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientContactID", SqlDbType.Int, ParameterDirection.Input, [ClientContactID]))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, [ClientID]))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNewQuoteNo", SqlDbType.Bit, ParameterDirection.Input, [IsNewQuoteNo]))
                ' InputOutput, so the value the procedure assigns to NewQuoteID can be read back
                ' after execution.
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("NewQuoteID", SqlDbType.Int, ParameterDirection.InputOutput, [NewQuoteID]))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("QuoteByUID", SqlDbType.Int, ParameterDirection.Input, [QuoteByUID]))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("QuoteDate", SqlDbType.Date, ParameterDirection.Input, [QuoteDate]))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("QuoteID", SqlDbType.Int, ParameterDirection.Input, [QuoteID]))
                Dim result As New ZALRONOR.Common.DAL.Framework.ProcResult() With {.ProcName = "usp_ProcessQuote_Copy", .RootName = "Quote_Copy", .Parameters = parameters, .ProcType = DAL.Constants.Enums.ProcType.PROCESS, .PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold}
                ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New ZALRONOR.Common.DAL.Framework.Connection()
                Dim [cmd] As New SqlClient.SqlCommand()
                Dim startTime = Date.Now.Ticks
                Try
                    _infoMessage = New StringBuilder()
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    [cmd].Connection = conn.Conn
                    [cmd].CommandType = CommandType.StoredProcedure
                    [cmd].CommandTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessQuote_Copy)
                    [cmd].CommandText = result.ProcName
                    [cmd].Parameters.AddRange(parameters.ToArray())
                    ' Hooked up only after the connection exists, so each info message the server
                    ' sends during execution is appended to _infoMessage.
                    AddHandler [cmd].Connection.InfoMessage, AddressOf Proc_InfoMessage
                    [cmd].ExecuteNonQuery()
                    ' A null output gives ReturnValue Nothing rather than a cast failure;
                    ' otherwise the boxed integer is unboxed to Integer?.
                    If [cmd].Parameters("@NewQuoteID").Value Is DBNull.Value Then
                        result.ReturnValue = Nothing
                    Else
                        result.ReturnValue = DirectCast([cmd].Parameters("@NewQuoteID").Value, Integer?)
                    End If

                    result.Finalise(errorMessage, startTime, Nothing, Nothing, Nothing)
                Catch ex As SqlClient.SqlException
                    ' SQL errors go in Finalise's fifth argument and all other exceptions in its
                    ' fourth, so the result can tell them apart.
                    result.Finalise(errorMessage, startTime, Nothing, Nothing, ex)
                Catch ex As Exception
                    result.Finalise(errorMessage, startTime, Nothing, ex, Nothing)
                Finally
                    result.Information = _infoMessage
                    ' cmd.Connection is still Nothing when OpenConn threw, so the handler is
                    ' removed only when it could have been added.
                    If Not [cmd].Connection Is Nothing Then RemoveHandler [cmd].Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Runs on failure as well as success, so the cached job, quote, production,
                    ' stock and timesheet lists are emptied after every copy attempt.
                    CacheExpiry.ExpireProcessRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                    [cmd].Dispose()
                End Try

                Return result
            Finally
                ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class
End Namespace
