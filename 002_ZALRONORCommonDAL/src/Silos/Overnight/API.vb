' Runs the overnight processing stored procedure on the database named by the credentials given at
' construction and returns the outcome as a ProcResult. Execute opens a connection, routes the
' server's PRINT output through Proc_InfoMessage into a StringBuilder they share, and runs the
' procedure with no parameters. On success or failure it finalises the result, attaches the
' collected messages, expires process-related cache and closes the connection.
Imports System.Text
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Silos.Login

Namespace Silos.Overnight
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "Overnight"

        ''' <summary>
        ''' True only when exactly one cached item has the id, so both no match and duplicate ids
        ''' give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Dim result = Me.CacheItemList.Where(
                    Function(item) item.CacheItemID = id
                ).Count
                Return result = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute() As ProcResult
            Dim paramList As New List(Of SqlParameter)
            ' Stays Nothing throughout, so each Finalise call differs only in the exception
            ' passed.
            Dim resultData As String = Nothing

            'Set the last database access time for user tracking
            RENNONOR.LastActivityDateTime = Date.Now

            Try
                Execute = New ZALRONOR.Common.DAL.Framework.ProcResult With {
                    .ProcName = "usp_System_ProcessOvernight",
                    .RootName = "Overnight",
                    .Parameters = paramList,
                    .ProcType = Enums.ProcType.PROCESS
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim con As New ZALRONOR.Common.DAL.Framework.Connection
                Dim cmd As New SqlClient.SqlCommand
                ' Taken before the connection opens, so the timing given to Finalise includes
                ' connecting.
                Dim tick As Long = Date.Now.Ticks
                Try
                    'Capture the database PRINT statements for information
                    _infoMessage = New StringBuilder
                    If Not con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(con.ConnectionError)
                    End If

                    cmd.Connection = con.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(20213)
                    cmd.CommandText = Execute.ProcName

                    'Add in the parameters
                    cmd.Parameters.AddRange(paramList.ToArray)

                    ' Attached only once the command has its connection, and detached in Finally
                    ' so the connection no longer calls back into this instance.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    'Actually run the proc
                    cmd.ExecuteNonQuery()

                    'Process and return result
                    Execute.Finalise(resultData, tick)

                Catch ex As SqlException
                    ' Caught before the general Exception handler because SqlException derives
                    ' from it, and passed in a different optional argument position.
                    Execute.Finalise(resultData, tick, , , ex)
                Catch ex As Exception
                    Execute.Finalise(resultData, tick, , ex)
                Finally
                    ' Set on failure too, so messages printed before an error are still returned.
                    Execute.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    CacheExpiry.ExpireProcessRelatedCache()
                    If con IsNot Nothing Then
                        con.CloseConn()
                    End If
                    con.Dispose()
                    cmd.Dispose()
                End Try

            Finally
                ' The outer Try makes the busy indicator hide even if setup before the inner Try
                ' throws.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class
End Namespace
