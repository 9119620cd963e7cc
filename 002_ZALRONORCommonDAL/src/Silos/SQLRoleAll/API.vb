' Runs the stored procedure usp_Permissions_ProcessSQLRoleAll with no parameters and reports the
' outcome as a ProcResult instead of throwing. Execute opens a connection with the credentials
' given to the constructor and attaches Proc_InfoMessage, so PRINT output collects in
' _infoMessage. It then runs the procedure and lets Finalise record the elapsed time and any
' exception. Its Finally block copies the messages into the result, detaches the handler, calls
' CacheExpiry.ExpireProcessRelatedCache and closes the connection, whether or not the call failed.
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework
Imports System.Data.SqlClient
Imports ZALRONOR.Common.Helpers
Namespace Silos.SQLRoleAll
Public Class API
	Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
	Friend Property CacheName As String = "SQLRoleAll"
	Private ReadOnly _appDbCredentials As AppDBCredentials
	Private _infoMessage As System.Text.StringBuilder
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			' True only when exactly one item has this id, so two items with id 5 give Count 2 and
			' False.
			Return Me.CacheItemList.Where(Function(item)item.CacheItemID = id).Count() = 1
		End Get
	End Property
	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub
	''' <summary>
	''' Process SQLRoleAll
	''' </summary>
	Public Function Execute() As ProcResult
		Dim parameters As New List(Of SqlParameter)
		Dim errorMessage As String = Nothing
		RENNONOR.LastActivityDateTime = DateTime.Now
		Try
			Dim result As New ProcResult With {.ProcName = "usp_Permissions_ProcessSQLRoleAll", .RootName = "SQLRoleAll", .Parameters = parameters, .ProcType = DAL.Constants.Enums.ProcType.PROCESS, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}
			RENNONOR.ShowDALHourGlass?.Invoke()
			Dim _Conn As New Framework.Connection
			Dim SQLCmd As New SqlCommand
			Dim startTime As Long = DateTime.Now.Ticks
			Try
				' A new builder on each call means Information holds only this run's messages; it
				' must exist before the handler is attached.
				_infoMessage = New System.Text.StringBuilder
				_Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
				SQLCmd.Connection = _Conn.Conn
				SQLCmd.CommandType = CommandType.StoredProcedure
				SQLCmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessSQLRoleAll)
				SQLCmd.CommandText = result.ProcName
				SQLCmd.Parameters.AddRange(parameters.ToArray)
				AddHandler SQLCmd.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)
				SQLCmd.ExecuteNonQuery()
				' errorMessage is never set here, so Finalise always gets Nothing for it; only
				' startTime and the exception slot vary.
				result.Finalise(errorMessage, startTime, Nothing, Nothing, Nothing)
			Catch ex As SqlException
				result.Finalise(errorMessage, startTime, Nothing, Nothing, ex)
			Catch ex As Exception
				' Other exceptions go in the fourth slot and SqlException in the fifth; neither is
				' rethrown.
				result.Finalise(errorMessage, startTime, Nothing, ex, Nothing)
			Finally
				result.Information = _infoMessage
				' If OpenConn threw, Connection was never assigned, so there is no handler to
				' remove.
				If SQLCmd.Connection IsNot Nothing Then RemoveHandler SQLCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				CacheExpiry.ExpireProcessRelatedCache()
				If _Conn IsNot Nothing Then
					_Conn.CloseConn()
				End If
				_Conn.Dispose()
				SQLCmd.Dispose()
			End Try
			Return result
		Finally
			' Runs even when the inner block throws, so the hourglass is always hidden.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function
	''' <summary>
	''' Handle SQL execute 'PRINT' statement information/message
	''' </summary>
	Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
		_infoMessage.AppendLine(e.Message)
	End Sub
End Class
End Namespace
