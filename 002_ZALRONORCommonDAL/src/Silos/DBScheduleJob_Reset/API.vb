' Runs the usp_System_ProcessDBScheduleJob_Reset procedure for an optional JobID and reports the
' outcome as a Framework.ProcResult. Server info messages raised during the run are gathered by
' Proc_InfoMessage into _infoMessage and returned as Information. Whether the procedure succeeds
' or fails, the Finally block then empties the DBScheduleJob cache, so later DBScheduleJob reads
' query the database again.
Imports System.Collections.Concurrent
Imports System.Text

Namespace Silos.DBScheduleJob_Reset

Public Class API

#Region "Fields"

	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

	''' <summary>
	''' Recreated at the start of each Execute and filled by Proc_InfoMessage while the procedure
	''' runs.
	''' </summary>
	Private _infoMessage As StringBuilder

#End Region

#Region "Constructors"

	Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

#End Region

#Region "Properties"

	Friend Property CacheItemList() As BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem) = New BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)()

	Friend Property CacheName() As String = "DBScheduleJob_Reset"

	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

#End Region

#Region "Methods"

#Region "Process Proc"

	Public Function Execute(Optional JobID As Integer? = Nothing) As Framework.ProcResult

		Dim paramList As New List(Of SqlClient.SqlParameter)

		Dim masterKey As String = Nothing

		ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
		Try

			paramList.Add(Helpers.ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))

			Dim ProcResult As New Framework.ProcResult With {
				.ProcName = "usp_System_ProcessDBScheduleJob_Reset",
				.RootName = "DBScheduleJob_Reset",
				.Parameters = paramList,
				.ProcType = Constants.Enums.ProcType.PROCESS,
				.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
			}

			ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

			Dim conn As New Framework.Connection

			Dim cmd As New SqlClient.SqlCommand
			Dim startTicks As Long

			startTicks = DateTime.Now.Ticks
			Try

				_infoMessage = New StringBuilder
				conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

				cmd.Connection = conn.Conn
				cmd.CommandType = CommandType.StoredProcedure
				cmd.CommandTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessDBScheduleJob_Reset)
				cmd.CommandText = ProcResult.ProcName

				cmd.Parameters.AddRange(paramList.ToArray)
				' Attached before ExecuteNonQuery so that messages raised during the run reach
				' Proc_InfoMessage.
				AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

				cmd.ExecuteNonQuery()

				ProcResult.Finalise(masterKey, startTicks, Nothing, Nothing, Nothing)

			Catch ex As SqlClient.SqlException
				ProcResult.Finalise(masterKey, startTicks, Nothing, Nothing, ex)
			Catch ex As Exception
				ProcResult.Finalise(masterKey, startTicks, Nothing, ex, Nothing)
			Finally

				' Set in Finally so that messages gathered before an error are still returned.
				ProcResult.Information = _infoMessage

				' cmd.Connection stays Nothing when OpenConn throws, hence the check before
				' detaching.
				If cmd.Connection IsNot Nothing Then
					RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				End If

				' Because this is in Finally, the DBScheduleJob cache is emptied even when the
				' procedure or connection fails.
				CacheExpiry.ExpireProcessRelatedCache()

				If conn IsNot Nothing Then conn.CloseConn()
				conn.Dispose()
				cmd.Dispose()

			End Try

			Return ProcResult

		Finally
			ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

	''' <summary>
	''' SQL Server raises InfoMessage for PRINT output and low-severity errors; each message is
	''' appended on its own line.
	''' </summary>
	Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
		_infoMessage.AppendLine(e.Message)
	End Sub

#End Region

#End Region

End Class

End Namespace
