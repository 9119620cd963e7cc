' Runs the stored procedure usp_Permissions_ProcessDBUser_SqlLoginAgentPassword with one varchar
' password parameter and returns a ProcResult rather than throwing on database errors. The
' constructor stores the credentials. Execute builds the parameters, shows the hourglass and opens
' a connection. It subscribes Proc_InfoMessage so server messages collect in _infoMessage, then
' runs the command. Whether it succeeds or fails, it attaches those messages, unsubscribes, calls
' this namespace's cache expiry, and closes and disposes the connection and command before the
' hourglass is hidden.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.DateTime
Imports System.Text

Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.DBUser_SqlLoginAgentPassword
Public Class API

    ' Caching - Start

    '*****************************
    ' Type specific functionality
    '*****************************

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    ''' <summary>
    ''' The name of this cache; the class itself never reads it.
    ''' </summary>
    Friend Property CacheName As String = "DBUser_SqlLoginAgentPassword"

    ' Caching - End


    Private ReadOnly _appDbCredentials As AppDBCredentials
    ' Information
    Private _infoMessage As StringBuilder

    ''' <summary>
    ''' True only when exactly one cached item has the id. For example, two items with id 5 give a
    ''' Count of 2, so the result is False, and no match also gives False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Any exception from the command is captured in the returned ProcResult. The outer Finally
    ''' hides the hourglass even if building the parameters throws before it was shown.
    ''' </summary>
    Public Function Execute(
        Optional ByVal UserPassword As String = Nothing) As ProcResult


        Dim lproperties As List(Of SqlClient.SqlParameter) = New List(Of SqlParameter)
        Dim errMessage As String = Nothing
        RENNONOR.LastActivityDateTime = Now

        Try


            lproperties.Add(ParameterHelper.CreateParameter("UserPassword", SqlDbType.VarChar, ParameterDirection.Input, UserPassword))

            Dim procResult As ProcResult = New ProcResult() With { _
				.ProcName = "usp_Permissions_ProcessDBUser_SqlLoginAgentPassword", _
				.RootName = "DBUser_SqlLoginAgentPassword", _
				.Parameters = lproperties, _
				.ProcType = ProcType.PROCESS, _
				.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold _
			}

            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As New SqlCommand
            ' The start time in ticks is passed to every Finalise call, together with the
            ' threshold set above.
            Dim start As Long = Now.Ticks


            Try
                ' A new builder on each call, so messages from an earlier Execute on this instance
                ' are not carried over.
                _infoMessage = New StringBuilder

                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_SqlLoginAgentPassword)
                cmd.CommandText = procResult.ProcName
                cmd.Parameters.AddRange(lproperties.ToArray)

                ' Subscribed only after the command has its connection. The Finally below removes
                ' it again.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                cmd.ExecuteNonQuery()

                ' Output results
                procResult.Finalise(errMessage, start, Nothing, Nothing, Nothing)


            Catch exSql As SqlException
                ' SqlException is caught before Exception because it derives from it; in the other
                ' order this branch would never run.
                procResult.Finalise(errMessage, start, Nothing, Nothing, exSql)
            Catch ex As Exception
                procResult.Finalise(errMessage, start, Nothing, ex, Nothing)
            Finally
                ' Set in Finally, so server messages reach the caller on failure as well.
                procResult.Information = _infoMessage
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
                cmd.Dispose()
            End Try
            Return procResult

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
