' Saves a database user's password by running usp_Permissions_SaveDBUserPassword on a new
' connection built from the credentials passed to the constructor. It returns a ProcResult
' carrying the user ID that the procedure writes back. After every attempt, whether or not it
' succeeded, CacheExpiry clears many cached lists. The hourglass callbacks bracket the whole call,
' and the shared last-activity time is stamped on entry.
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports System.Data
Imports System.Data.SqlClient

Namespace Silos.DBUserPassword
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUserPassword"

        ''' <summary>
        ''' Default property, so it reads as api(id). It is True only when exactly one cached item
        ''' has that ID, so no match and duplicate IDs both give False. Each call scans the whole
        ''' collection.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Save(DBUserID As Integer?, UserPassword As String, WebUID As Integer?) As ProcResult
            Dim procParams As New List(Of SqlParameter)
            Dim Message As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try


                'Setup all the parameters for this type passed into it
                procParams.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
                procParams.Add(ParameterHelper.CreateParameter("UserPassword", SqlDbType.VarChar, ParameterDirection.Input, UserPassword))
                procParams.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                ' DBUserID is declared InputOutput so the procedure can send the saved user's ID
                ' back through the same parameter. It is read after ExecuteNonQuery.
                Dim procResult As New ProcResult With {
                    .ProcName = "usp_Permissions_SaveDBUserPassword",
                    .RootName = "DBUserPassword",
                    .Parameters = procParams,
                    .ProcType = Enums.ProcType.SAVE,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim command As SqlCommand
                Dim start As Long = DateTime.Now.Ticks
                Try
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    command = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_SaveDBUserPassword), .CommandText = procResult.ProcName}
                    command.Parameters.AddRange(procParams.ToArray)

                    command.ExecuteNonQuery()
                    ' The procedure must fill DBUserID. DBNull raises an exception, which the
                    ' general Catch turns into a failed result instead of letting it escape to the
                    ' caller.
                    If command.Parameters("@DBUserID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for DBUserID")
                    End If
                    procResult.ReturnValue = DirectCast(command.Parameters("@DBUserID").Value, Integer?)

                    procResult.Finalise(Message, start)
                Catch ex As SqlException
                    ' Each outcome calls Finalise with the same message and start ticks. SQL
                    ' errors and other errors go in under different named arguments.
                    procResult.Finalise(Message, start, sqlException:=ex)
                Catch ex As Exception
                    procResult.Finalise(Message, start, exception:=ex)
                Finally
                    ' Because this is in Finally, a failed save still clears the caches, and it
                    ' happens before the connection is closed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try
                Return procResult
            Finally
                ' Hiding the hourglass in the outer Finally covers every exit, including a failure
                ' while building parameters before it was shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function


    End Class
End Namespace
