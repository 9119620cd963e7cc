' Saves a user's verified state through a stored procedure, returns the outcome as a ProcResult,
' and checks cache entries by id. Save builds the parameters, opens a connection with the
' credentials given to the constructor, runs the procedure, reads DBUserID back as the return
' value, and records timing and any error through Finalise. Cache expiry and closing the
' connection run whether or not the call succeeds. The hide-hourglass callback runs last.
Namespace Silos.DBUser_IsVerified
	Public Class API

		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

		''' <summary>
		''' Thread-safe list that the default property searches by CacheItemID.
		''' </summary>
		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
		Friend Property CacheName As String = "DBUser_IsVerified"

		Public Sub New(appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub
		Public Function Save(DBUserID As Integer?, WebUID As Integer?) As Framework.ProcResult

			Dim lParameters As New List(Of SqlClient.SqlParameter)
			Dim lSqlConnection As SqlClient.SqlConnection
			Dim lSqlCommand As SqlClient.SqlCommand
			Dim lProcResult As Framework.ProcResult
			Dim lConnection As Framework.Connection

			Const cExceptionMessage As String = Nothing
			Dim lProcStartTicks As Long

			Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
			Try

				' InputOutput lets the procedure write a DBUserID back, which is read after
				' execution.
				lParameters.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
				lParameters.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

				lProcResult = New Framework.ProcResult() With
						{
							.ProcName = "usp_Permissions_SaveDBUser_IsVerified",
							.RootName = "DBUser_IsVerified",
							.Parameters = lParameters,
							.ProcType = Constants.Enums.ProcType.[SAVE],
							.PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
						}

				Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
				lConnection = New ZALRONOR.Common.DAL.Framework.Connection()
				lProcStartTicks = DateTime.Now.Ticks
				Try

					' A failure to open the connection is caught below and recorded in the result
					' rather than thrown to the caller.
					lConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
					lSqlConnection = lConnection.Conn
					lSqlCommand = New SqlClient.SqlCommand() With
						{
							.Connection = lSqlConnection,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_SaveDBUser_IsVerified),
							.CommandText = lProcResult.ProcName
						}
					lSqlCommand.Parameters.AddRange(lParameters.ToArray())
					lSqlCommand.ExecuteNonQuery()

					' A DBNull output is raised as an exception so that it is finalised through
					' the general Exception branch.
					If lSqlCommand.Parameters("@DBUserID").Value Is DBNull.Value Then
						Throw New Exception("No value was returned for DBUserID")
					Else
						lProcResult.ReturnValue = CType(lSqlCommand.Parameters("@DBUserID").Value, Integer?)
						lProcResult.Finalise(cExceptionMessage, lProcStartTicks, Nothing, Nothing, Nothing)
					End If

				Catch ex As SqlClient.SqlException
					' SqlExceptions go in the fifth argument and other exceptions in the fourth,
					' so Finalise can tell them apart.
					lProcResult.Finalise(cExceptionMessage, lProcStartTicks, Nothing, Nothing, ex)
				Catch ex As Exception
					lProcResult.Finalise(cExceptionMessage, lProcStartTicks, Nothing, ex, Nothing)
				Finally
					' Runs on success and on failure, so related cache is expired even after an
					' error.
					CacheExpiry.ExpireSaveRelatedCache()
					If lConnection IsNot Nothing Then
						lConnection.CloseConn()
					End If
					lConnection.Dispose()
				End Try
				Return lProcResult
			Finally
				Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function
		''' <summary>
		''' Returns True only when exactly one entry has the id: two entries with id 5 give a Count
		''' of 2, so the result is False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return (From item In CacheItemList
						    Where item.CacheItemID = id).Count = 1
			End Get
		End Property
	End Class
End Namespace
