' Sets a quote's status by running usp_ProcessQuote_SetStatus and reports the outcome in a
' ProcResult. Execute sends QuoteID as an input-output parameter and reads it back as the return
' value. It collects server info messages through Proc_InfoMessage into _infoMessage. After every
' run, whether it succeeded or failed, it calls CacheExpiry.ExpireProcessRelatedCache before
' closing the connection, and the hour-glass hooks wrap the whole call.
Imports System.Text

Namespace Silos.Quote_SetStatus
Public Class API
    
    ''' <summary>
    ''' True only when exactly one cached item carries this ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' Reset at the start of each database call and filled by Proc_InfoMessage; it is handed to the
    ''' result as its Information.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As Concurrent.BlockingCollection(Of DAL.Framework.CacheItem) = New Concurrent.BlockingCollection(Of DAL.Framework.CacheItem)
    Friend Property CacheName As String = "Quote_SetStatus"

    Public Function Execute(Optional ByVal QuoteID As Integer? = Nothing, Optional ByVal QuoteStatusID As Integer? = Nothing) As DAL.Framework.ProcResult

        'If Silo specific code found then
        'Add silo specific implementation code within RENNONOR/Overrides/Execute_vb.vb
        Dim ListOfParams As New List(Of SqlClient.SqlParameter)
        Dim ErrorMsg As String = Nothing

        'Set LastActivityDateTime
        ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = System.DateTime.Now

        Try
            'START Populate ListOfParams with procedure specific parameters (this block is auto-generated initially but you may modify if required)
            ListOfParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("QuoteID", SqlDbType.Int, ParameterDirection.InputOutput, QuoteID))
            ListOfParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("QuoteStatusID", SqlDbType.Int, ParameterDirection.Input, QuoteStatusID))
            'END Populate ListOfParams

            Dim Result As New DAL.Framework.ProcResult With {
            .ProcName = "usp_ProcessQuote_SetStatus",
            .RootName = "Quote_SetStatus",
            .Parameters = ListOfParams,
            .ProcType = DAL.Constants.Enums.ProcType.PROCESS,
            .PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
            }
            'START Process Result logic (this block is auto-generated initially but you may modify if required)
            'display the Hour Glass 
            ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            Dim sqlConnection As New DAL.Framework.Connection
            Dim sqlCommand As New SqlClient.SqlCommand
            Dim StartTime As Long = System.DateTime.Now.Ticks
            Try
            'capture any messages (e.g. PRINT @MyText) returned from executing the procedure
            _infoMessage = New StringBuilder
            sqlConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
            With sqlCommand
                .Connection = sqlConnection.Conn
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessQuote_SetStatus)
                .CommandText = Result.ProcName
            End With
            sqlCommand.Parameters.AddRange(ListOfParams.ToArray)
            ' The handler is attached before ExecuteNonQuery, so PRINT and other low-severity
            ' messages raised during the call are captured.
            AddHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
            sqlCommand.ExecuteNonQuery()
            ' A database NULL comes back as DBNull and becomes Nothing; otherwise the boxed
            ' Integer is unboxed to Integer? and stored as ReturnValue.
            If sqlCommand.Parameters("@QuoteID").Value Is DBNull.Value Then
                Result.ReturnValue = Nothing
            Else
                Result.ReturnValue = DirectCast(sqlCommand.Parameters("@QuoteID").Value, Integer?)
            End If
            Result.Finalise(ErrorMsg, StartTime, Nothing, Nothing, Nothing)
            Catch ex As SqlClient.SqlException
                'database level exceptions e.g. timeout expired
                Result.Finalise(ErrorMsg, StartTime, Nothing, Nothing, ex)
            Catch ex As Exception
                'other exceptions
                Result.Finalise(ErrorMsg, StartTime, Nothing, ex, Nothing)
            Finally
                ' Set in Finally, so messages gathered before a failure still reach the caller.
                Result.Information = _infoMessage
                ' Detaching the handler stops later messages on this connection from landing in
                ' this instance's builder.
                If sqlCommand.Connection IsNot Nothing Then RemoveHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Cache expiry runs after both success and failure, before the connection is
                ' closed.
                CacheExpiry.ExpireProcessRelatedCache()
                sqlConnection?.CloseConn()
                sqlConnection.Dispose()
                sqlCommand.Dispose()
            End Try
            Return Result
            'END Process Result logic
        Finally
            ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke() 'hide the Hour Glass
        End Try
        'End of silo specific code
    End Function

    ''' <summary>
    ''' Appends each server message on its own line.
    ''' </summary>
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
    
End Class
End Namespace
