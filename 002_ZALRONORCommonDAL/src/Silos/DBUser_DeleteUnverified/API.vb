' Runs the stored procedure usp_Permissions_ProcessDBUser_DeleteUnverified with no parameters,
' using the credentials given at construction, and returns a ProcResult describing the run.
' Execute records the activity time and shows the busy indicator. It then opens a connection and
' hooks its InfoMessage event so server messages collect in a StringBuilder. It executes the
' procedure and finalises the result with whichever exception occurred. Cleanup copies the
' messages into the result, unhooks the handler, and clears the process-related caches via
' CacheExpiry. It then closes and disposes the connection and command and finally hides the
' indicator.
#Region " Imports "

Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos.DBUser_CheckPassword
Imports ZALRONOR.Common.Helpers

#End Region

Namespace Silos.DBUser_DeleteUnverified
Public Class API

#Region " Fields "

  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Replaced at the start of each Execute and filled by Proc_InfoMessage. It is shared by every
  ''' call on the same instance.
  ''' </summary>
  Private _infoMessage As StringBuilder

#End Region

#Region " Properties "

  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

  Friend Property CacheName As String = "DBUser_DeleteUnverified"

  ''' <summary>
  ''' Default indexer that is True only when exactly one item has the given ID. For example, no
  ''' match or two items with ID 5 both give False.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
    End Get
  End Property

#End Region

#Region " Constructor "

  Public Sub New(ByVal appDbCredentials As AppDBCredentials)

    _appDbCredentials = appDbCredentials

  End Sub

#End Region

#Region " Execute "

  Public Function Execute() As ProcResult

    Dim result As ProcResult
    Dim parameters As New List(Of SqlParameter)
    ' Never assigned here, so Finalise always receives Nothing for the XML.
    Dim xmlResult As String = Nothing

    ' Stamped before any Try, so it is updated even if the setup below fails.
    RENNONOR.LastActivityDateTime = DateTime.Now

    ' The outer Try exists so the hourglass is hidden on every path, including the early return.
    Try

      result = New ProcResult With {
        .ProcName = "usp_Permissions_ProcessDBUser_DeleteUnverified",
        .RootName = "DBUser_DeleteUnverified",
        .Parameters = parameters,
        .ProcType = Enums.ProcType.PROCESS,
        .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
      }

      RENNONOR.ShowDALHourGlass?.Invoke()

      Dim conn As New Connection()
      Dim cmd As New SqlCommand()
      ' Taken before the connection opens, so the duration given to Finalise includes connecting.
      Dim startTicks As Long = DateTime.Now.Ticks

      Try

        _infoMessage = New StringBuilder()
        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
        cmd.Connection = conn.Conn
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_DeleteUnverified)
        cmd.CommandText = result.ProcName
        cmd.Parameters.AddRange(parameters.ToArray())

        ' Hooked before execution so messages raised while the procedure runs are captured.
        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

        cmd.ExecuteNonQuery()

        result.Finalise(xmlResult, startTicks, Nothing, Nothing, Nothing)

      Catch sqlEx As SqlException

        ' SqlException goes in the fifth slot and any other exception in the fourth. SqlException
        ' must be caught first, otherwise the general handler would take it.
        result.Finalise(xmlResult, startTicks, Nothing, Nothing, sqlEx)

      Catch ex As Exception

        result.Finalise(xmlResult, startTicks, Nothing, ex, Nothing)

      Finally

        ' Set in Finally so messages gathered before a failure still reach the caller.
        result.Information = _infoMessage
        ' cmd.Connection is still Nothing if OpenConn threw before the command was linked to it.
        If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

        ' Runs in Finally, so the caches are cleared even when the procedure fails.
        CacheExpiry.ExpireProcessRelatedCache()

        If conn IsNot Nothing Then conn.CloseConn()
        conn.Dispose()
        cmd.Dispose()

      End Try

      ' Returning from inside the outer Try still runs its Finally first.
      Return result

    Finally

      RENNONOR.HideDALHourGlass?.Invoke()

    End Try

  End Function

  Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)

    _infoMessage.AppendLine(e.Message)

  End Sub

#End Region


End Class
End Namespace
