' Saves notes against an event-log entry through the usp_System_SaveEventLog_Notes procedure and
' reports the outcome in a ProcResult. Save sends the ID as an input-output parameter and stores
' the ID the procedure writes back in ReturnValue. It records success or any exception through
' Finalise instead of throwing. After every attempt it has CacheExpiry clear the caches of two
' related silos.
Imports System.Collections.Concurrent

Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.EventLog_Notes

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials


    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CInt(CacheItemList.Where(Function(item) item.CacheItemID = id).Count) = 1
        End Get
    End Property
    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    Sub New(ByVal appDbCredentials As AppDBCredentials)

        CacheItemList = New BlockingCollection(Of CacheItem)()
        CacheName = "EventLog_Notes"

        _appDbCredentials = appDbCredentials

    End Sub


    Public Function Save(ByVal EventLogID As Integer?, ByVal Notes As String) As ProcResult

        Dim parameters As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)()
        Dim result As ProcResult
        Dim changesSinceLastRequest As String = Nothing

        Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' InputOutput lets the procedure write the entry's ID back into this parameter, which
            ' is read after the call.
            parameters.Add(ParameterHelper.CreateParameter("EventLogID", SqlDbType.Int, ParameterDirection.InputOutput, EventLogID))
            parameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))

            result = New ProcResult With {.ProcName = "usp_System_SaveEventLog_Notes", .RootName = "EventLog_Notes", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.SAVE, .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold}

            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As Connection = New Connection()
            Dim cmd As SqlClient.SqlCommand
            Dim sqlTimer As Long = DateTime.Now.Ticks

            Try

                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                cmd = New SqlClient.SqlCommand()
                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_SaveEventLog_Notes)
                cmd.CommandText = result.ProcName

                cmd.Parameters.AddRange(parameters.ToArray)

                cmd.ExecuteNonQuery()

                ' A DBNull ID counts as failure; the exception thrown here is caught below and
                ' recorded in result, so it does not reach the caller.
                If cmd.Parameters("@EventLogID").Value IsNot DBNull.Value Then
                    result.ReturnValue = DirectCast(cmd.Parameters("@EventLogID").Value, Integer?)
                Else
                    Throw New Exception("No value was returned for EventLogID")
                End If

                result.Finalise(changesSinceLastRequest, sqlTimer, Nothing, Nothing, Nothing)
            Catch ex As SqlClient.SqlException
                result.Finalise(changesSinceLastRequest, sqlTimer, Nothing, Nothing, ex)
            Catch ex As Exception
                result.Finalise(changesSinceLastRequest, sqlTimer, Nothing, ex, Nothing)
            Finally
                ' Clears the related caches whether the save succeeded or failed, before the
                ' connection is closed.
                CacheExpiry.ExpireSaveRelatedCache()
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try

        Finally
            ' Hides the hourglass even when building the parameters or the result throws.
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

        Return result

    End Function


End Class

End Namespace
