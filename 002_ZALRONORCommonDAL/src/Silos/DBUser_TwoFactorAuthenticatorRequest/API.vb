' Runs the usp_Permissions_ProcessDBUser_TwoFactorAuthenticatorRequest stored procedure for one
' optional DBUserID and returns a ProcResult. Errors inside the execution block are folded into
' that result rather than thrown. Execute builds the parameter and opens a connection from the
' credentials stored by the constructor. It runs the procedure without reading rows and gathers
' server info messages through Proc_InfoMessage into _infoMessage, which is reset per call. Its
' Finally attaches the messages, calls this namespace's CacheExpiry.ExpireProcessRelatedCache, and
' closes and disposes the connection and command.
Namespace Silos.DBUser_TwoFactorAuthenticatorRequest

	''' A switchboard offering services for table: DBUser_TwoFactorAuthenticatorRequest
Public Class API

	''' <summary>
	''' Set once by the constructor and read by each Execute call to open its connection.
	''' </summary>
	Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

#Region " INTERNAL PROPERTIES "

	Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)()

	Friend Property CacheName As String = "DBUser_TwoFactorAuthenticatorRequest"

	''' <summary>
	''' This is the default property, read as api(id). It returns True only when exactly one cached
	''' item carries that id, and False for none or for duplicates.
	''' </summary>
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return (From item As ZALRONOR.Common.DAL.Framework.CacheItem In CacheItemList
			 Where item.CacheItemID = id).Count = 1
		End Get
	End Property

#End Region


#Region " Constructor "

	''' <summary>
	''' Constructor
	''' </summary>
	''' <param name="appDbCredentials">Database credentials</param>
	Public Sub New(appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

#End Region
	''' <summary>
	''' USP_Permissions_ProcessDBUser_TwoFactorAuthenticatorRequest
	''' </summary>
	''' <param name="DBUserID">Input parameter for DBUserID</param>

	Public Function Execute(Optional ByVal DBUserID As Integer? = Nothing) As ZALRONOR.Common.DAL.Framework.ProcResult

		Dim parameters As New List(Of Data.SqlClient.SqlParameter)
		Dim cacheUpdateOperation As String = Nothing ' This will be used to communicate our cache needs back the cache update step (e.g.CacheInsert/CacheUpdate/CacheRemove)

		' GetQueryTimeout receives this value, and its return value becomes the command timeout.
		Const timeoutSeconds As Integer = 21732

		ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

		Try

			'Build the parameters

			parameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", Data.SqlDbType.Int, Data.ParameterDirection.Input, DBUserID))


			Dim procResult As New ZALRONOR.Common.DAL.Framework.ProcResult() With {
				.ProcName = "usp_Permissions_ProcessDBUser_TwoFactorAuthenticatorRequest",
				.RootName = "DBUser_TwoFactorAuthenticatorRequest",
				.Parameters = parameters,
				.ProcType = ZALRONOR.Common.DAL.Constants.Enums.ProcType.PROCESS
			}

			ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

			Dim dbConnection As New ZALRONOR.Common.DAL.Framework.Connection
			Dim cmd As New Data.SqlClient.SqlCommand
			' The tick count is taken before the connection opens and is handed to the Finalise
			' call on every path.
			Dim procAPStart As Long = DateTime.Now.Ticks

			Try

				' A fresh buffer per call keeps messages from earlier executions out of this
				' result.
				_infoMessage = New Text.StringBuilder

				' A failed open is thrown as an Exception with the connection error text. The
				' general Catch reports it through Finalise.
				If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.[Database], _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(dbConnection.ConnectionError)
				End If

				cmd.Connection = dbConnection.Conn

				cmd.CommandType = Data.CommandType.StoredProcedure
				cmd.CommandTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(timeoutSeconds)
				cmd.CommandText = procResult.ProcName
				cmd.Parameters.AddRange(parameters.ToArray)

				AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				cmd.ExecuteNonQuery()
				procResult.Finalise(cacheUpdateOperation, procAPStart, Nothing, Nothing, Nothing)

			Catch sqlEx As SqlClient.SqlException
				' SqlException goes into the last Finalise argument, and other exceptions go into
				' the fourth. The specific Catch must stay first.
				procResult.Finalise(cacheUpdateOperation, procAPStart, Nothing, Nothing, sqlEx)
			Catch ex As Exception
				procResult.Finalise(cacheUpdateOperation, procAPStart, Nothing, ex, Nothing)
			Finally
				procResult.Information = _infoMessage
				' If the open failed, cmd.Connection is Nothing and no handler was added, so the
				' guard skips the removal.
				If Not cmd.Connection Is Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				CacheExpiry.ExpireProcessRelatedCache()
				If Not dbConnection Is Nothing Then dbConnection.CloseConn()
				dbConnection.Dispose()
				cmd.Dispose()
			End Try

			Return procResult

		Finally

			' This undoes ShowDALHourGlass. The ?. leaves it a no-op when no handler is set.
			ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

		End Try

	End Function

	Private _infoMessage As Text.StringBuilder

	Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs)
		_infoMessage.AppendLine(e.Message)
	End Sub

End Class

End Namespace
