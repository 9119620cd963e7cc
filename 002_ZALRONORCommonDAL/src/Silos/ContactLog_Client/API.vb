Imports ZALRONOR.Common.Helpers

Namespace Silos.ContactLog_Client
''' <summary>
''' Writes contact log entries through usp_SaveContactLog_Client. Save does not read the cache list.
''' Instead it expires related caches after every attempt, so later reads query again.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of DAL.Framework.CacheItem)
    Friend Property CacheName As String

    ''' <summary>
    ''' True only when exactly one cached item has this id. Zero or duplicate matches give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(
        id As Long
        ) As Boolean
        Get
            Return (
                CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
                )
        End Get
    End Property

    Public Sub New(
        appDbCredentials As DAL.Framework.AppDBCredentials
        )
        Me.CacheItemList = New System.Collections.Concurrent.BlockingCollection(Of DAL.Framework.CacheItem)
        Me.CacheName = "ContactLog_Client"
        Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' All twelve arguments go to the proc as parameters, Nothing included. Database and other
    ''' errors inside the inner Try are recorded in the returned ProcResult through Finalise, not
    ''' thrown.
    ''' </summary>
    Public Function Save(
        ActionByUID As Integer?,
        ActionDate As Date?,
        ActionPriorityID As Integer?,
        AddedByUID As Integer?,
        AddedDateTime As DateTime?,
        ClientID As Integer?,
        CompletedByUID As Integer?,
        CompletedDateTime As DateTime?,
        ContactID As Integer?,
        ContactLogID As Integer?,
        Notes As String,
        Subject As String
    ) As DAL.Framework.ProcResult

        Dim params As New List(Of SqlClient.SqlParameter)
        Dim errorMsg As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ActionByUID", SqlDbType.Int, ParameterDirection.Input, ActionByUID))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ActionDate", SqlDbType.Date, ParameterDirection.Input, ActionDate))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ActionPriorityID", SqlDbType.Int, ParameterDirection.Input, ActionPriorityID))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("AddedByUID", SqlDbType.Int, ParameterDirection.Input, AddedByUID))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("AddedDateTime", SqlDbType.DateTime, ParameterDirection.Input, AddedDateTime))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("CompletedByUID", SqlDbType.Int, ParameterDirection.Input, CompletedByUID))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("CompletedDateTime", SqlDbType.DateTime, ParameterDirection.Input, CompletedDateTime))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ContactID", SqlDbType.Int, ParameterDirection.Input, ContactID))
            ' ContactLogID is InputOutput: the proc writes the saved row's id back into this
            ' parameter, which is read after execution.
            params.Add(
                DAL.Helpers.ParameterHelper.CreateParameter(
                    "ContactLogID", SqlDbType.Int, ParameterDirection.InputOutput, ContactLogID))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("Subject", SqlDbType.VarChar, ParameterDirection.Input, Subject))

            ' Parameters holds the same list later copied into the command, so the result records
            ' what was sent.
            Dim result As New DAL.Framework.ProcResult With {
                .ProcName = "usp_SaveContactLog_Client",
                .RootName = "ContactLog_Client",
                .Parameters = params,
                .ProcType = DAL.Constants.Enums.ProcType.SAVE,
                .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                }

            RENNONOR.ShowDALHourGlass?.Invoke

            Dim conn As New DAL.Framework.Connection
            Dim cmd As SqlClient.SqlCommand
            ' The start tick count is passed to Finalise to time the call.
            Dim sw As Long = DateTime.Now.Ticks

            Try

                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                ' The timeout is looked up by this proc's own key, not a shared one.
                cmd = New SqlClient.SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveContactLog_Client),
                    .CommandText = result.ProcName
                    }

                cmd.Parameters.AddRange(params.ToArray())

                cmd.ExecuteNonQuery()

                ' The lookup uses the name "@ContactLogID", so the parameter must carry that name.
                ' A DBNull output is thrown as an exception, which the general Catch records as a
                ' failed result.
                If cmd.Parameters("@ContactLogID").Value Is DBNull.Value Then _
                    Throw New Exception("No value was returned for ContactLogID")
                result.ReturnValue = cmd.Parameters("@ContactLogID").Value

                result.Finalise(errorMsg, sw, Nothing, Nothing, Nothing)

            Catch ex As SqlClient.SqlException
                result.Finalise(errorMsg, sw, Nothing, Nothing, ex)
            Catch ex As Exception
                result.Finalise(errorMsg, sw, Nothing, ex, Nothing)
            Finally
                ' Caches are expired whether the save succeeded or failed, before the connection
                ' closes, so no reader keeps rows from before the attempt.
                CacheExpiry.ExpireSaveRelatedCache()
                If Not conn Is Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try

            ' Reached after success or a caught failure. An exception while building parameters
            ' skips this and propagates past the outer Finally.
            Return result

        Finally
            ' Runs even when an exception occurs before the hourglass was shown.
            RENNONOR.HideDALHourGlass?.Invoke
        End Try

    End Function

End Class
End Namespace
