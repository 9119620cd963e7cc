' Runs the usp_Permissions_ProcessDBUser_TwoFactorAuthenticatorEmailSent stored procedure for one
' optional DBUserID and returns the outcome as a ProcResult. Errors raised inside the execution
' block are not thrown to the caller. Execute builds the parameter and opens a connection from the
' credentials given to the constructor. It runs the procedure without reading rows and gathers
' server info messages through Proc_InfoMessage into _infoMessage, which is reset on each call.
' Its Finally then attaches those messages to the result, clears related silos through CacheExpiry
' and closes the connection.
Namespace Silos.DBUser_TwoFactorAuthenticatorEmailSent

	''' A switchboard offering services for table: DBUser_TwoFactorAuthenticatorEmailSent
Public Class API

	''' <summary>
	''' Set once by the constructor and read by every Execute call to open its connection.
	''' </summary>
	Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

#Region " INTERNAL PROPERTIES "

	Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)()

	Friend Property CacheName As String = "DBUser_TwoFactorAuthenticatorEmailSent"

	''' <summary>
	''' This is the default property, so api(id) reads it. It is true only when exactly one cached
	''' item has that id, so no match and a duplicate both give False.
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
	''' USP_Permissions_ProcessDBUser_TwoFactorAuthenticatorEmailSent
	''' </summary>
	''' <param name="DBUserID">Input parameter for DBUserID</param>

	Public Function Execute(Optional ByVal DBUserID As Integer? = Nothing) As ZALRONOR.Common.DAL.Framework.ProcResult

		Dim parameters As New List(Of Data.SqlClient.SqlParameter)
		Dim cacheUpdateOperation As String = Nothing ' This will be used to communicate our cache needs back the cache update step (e.g.CacheInsert/CacheUpdate/CacheRemove)

		' This value is passed through GetQueryTimeout, and the return value of that call becomes
		' the command timeout.
		Const timeoutSeconds As Integer = 21731

		ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

		Try

			'Build the parameters

			parameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", Data.SqlDbType.Int, Data.ParameterDirection.Input, DBUserID))


			Dim procResult As New ZALRONOR.Common.DAL.Framework.ProcResult() With {
				.ProcName = "usp_Permissions_ProcessDBUser_TwoFactorAuthenticatorEmailSent",
				.RootName = "DBUser_TwoFactorAuthenticatorEmailSent",
				.Parameters = parameters,
				.ProcType = ZALRONOR.Common.DAL.Constants.Enums.ProcType.PROCESS
			}

			ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

			Dim dbConnection As New ZALRONOR.Common.DAL.Framework.Connection
			Dim cmd As New Data.SqlClient.SqlCommand
			' The start tick count is taken before the connection opens and is passed to whichever
			' Finalise call runs.
			Dim procAPStart As Long = DateTime.Now.Ticks

			Try
				_infoMessage = New Text.StringBuilder

				' A failed open becomes an exception, so it lands in the general Catch and is
				' reported through Finalise instead of escaping.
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
				' SqlException must be caught before Exception. It goes into the last Finalise
				' argument, and every other error goes into the one before it.
				procResult.Finalise(cacheUpdateOperation, procAPStart, Nothing, Nothing, sqlEx)
			Catch ex As Exception
				procResult.Finalise(cacheUpdateOperation, procAPStart, Nothing, ex, Nothing)
			Finally
				procResult.Information = _infoMessage
				' The guard covers a failed open: cmd.Connection was never assigned, so no handler
				' was added.
				If Not cmd.Connection Is Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				CacheExpiry.ExpireProcessRelatedCache()
				If Not dbConnection Is Nothing Then dbConnection.CloseConn()
				dbConnection.Dispose()
				cmd.Dispose()
			End Try

			Return procResult

		Finally

			' This is paired with ShowDALHourGlass. The ?. calls do nothing when no handler is
			' assigned.
			ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

		End Try

	End Function

	Private _infoMessage As Text.StringBuilder

	Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs)
		_infoMessage.AppendLine(e.Message)
	End Sub

End Class

End Namespace
