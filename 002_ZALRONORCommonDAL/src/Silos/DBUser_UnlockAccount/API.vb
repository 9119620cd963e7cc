#Region "Imports"
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports System.Collections.Concurrent
Imports Newtonsoft.Json
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Text
#End Region

Namespace Silos.DBUser_UnlockAccount

    ''' <summary>
    ''' Runs the unlock procedure for one user name. Errors are recorded in the returned ProcResult
    ''' rather than thrown.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#Region "Properties"
        Private _infoMessage As StringBuilder
        Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "DBUser_UnlockAccount"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this id, so duplicate ids give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
#End Region

#Region "Execute"
        ''' <summary>
        ''' Executes a PROCESS procedure in database returning a result of a single row.
        ''' If an error has occurred in data access (e.g. database server down), the Error property will contain the resulting exception.
        ''' </summary>
        ''' <param name="UserName">INOUT: NVARCHAR(50)</param>
        ''' <returns>A result object; testing the state of Error property will indicate it the operation was successful.</returns>
        Public Function Execute(Optional ByVal UserName As String = Nothing) As ProcResult

            Dim viewParams As New List(Of SqlClient.SqlParameter)
            Dim errorMessage As String = Nothing

            ' The activity time is stamped before the call, so it is updated even when the call
            ' fails.
            Global.ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
            Try
                ''Setup parameters
                viewParams.Add(ParameterHelper.CreateParameter("UserName", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, UserName))

                ''Setup result object
                Dim result As New ProcResult With {.ProcName = "usp_Permissions_ProcessDBUser_UnlockAccount", .RootName = "DBUser_UnlockAccount", .Parameters = viewParams, .ProcType = ProcType.PROCESS, .PerformanceLogThreshold = Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold}
                ''Call back to application (e.g. for user feedback)
                Global.ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                ''DB Connection life cycle
                Dim conn = New Connection
                ''Define proc call
                Dim cmd = New SqlClient.SqlCommand
                ''Execute call
                Dim executeStart As Long = Date.Now.Ticks
                Try
                    '1) OPEN the DB connection
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    '2) DEFINE the DB command
                    'db command
                    cmd.Connection = conn.Conn
                    cmd.CommandType = System.Data.CommandType.StoredProcedure
                    cmd.CommandTimeout = Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_UnlockAccount)
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(viewParams.ToArray)

                    '3) EXECUTE the DB command & wrap common database errors
                    _infoMessage = New StringBuilder()
                    ' The handler must be attached before ExecuteNonQuery so messages the
                    ' procedure prints are captured into the fresh buffer above.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()
                    ''Finalise result object (in success case)
                    result.Finalise(errorMessage, executeStart, Nothing, Nothing, Nothing)
                Catch sex As SqlClient.SqlException
                    ''Finalise result object (in exception case)
                    result.Finalise(errorMessage, executeStart, Nothing, Nothing, sex)
                Catch ex As Exception
                    ''Finalise result object (in exception case)
                    result.Finalise(errorMessage, executeStart, Nothing, ex, Nothing)
                Finally
                    ' This is set in Finally, so messages received before a failure still reach
                    ' the result.
                    result.Information = _infoMessage
                    ' cmd.Connection is still Nothing if OpenConn threw, and the handler was never
                    ' attached.
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Caches are cleared whether the call succeeded or failed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try
                ' Returning inside the outer Try still lets HideDALHourGlass run afterwards.
                Return result
            Finally
                ''Call back to application to restore hour glass
                Global.ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

#End Region

        ''' <summary>
        ''' Each server message goes on its own line. This relies on _infoMessage being created
        ''' before the handler is attached.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class

End Namespace
