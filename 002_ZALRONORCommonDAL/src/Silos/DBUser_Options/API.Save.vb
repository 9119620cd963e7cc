' Saves one user's two layout preferences through a stored procedure and returns a ProcResult
' carrying the user ID that the procedure sends back. Save shows the busy indicator, opens a
' connection with the credentials given to the constructor, runs the procedure and reads the
' output ID. Success or failure is recorded through Finalise. Its Finally steps then expire the
' related cache and close the connection before the indicator is hidden.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.Helpers
Imports System.Data.SqlClient
Imports System.Data
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Silos.DBUser_Options

Namespace Silos.DBUser_Options

	Public Partial Class API

		''' <summary>
		''' Set once at construction; every Save call opens its connection with these credentials.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials

		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function Save(
											ByVal DBUserID As Int32?,
											ByVal IsAutoCollapseFilterPanel As Boolean,
											ByVal IsAutoCollapseLeftMenu As Boolean
								 ) As ProcResult

			Dim plist As New List(Of SqlParameter)
			Dim errCode As String = Nothing
			RENNONOR.LastActivityDateTime = DateTime.Now
			Try
				'-- add parameters
				plist.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
				plist.Add(ParameterHelper.CreateParameter("IsAutoCollapseFilterPanel", SqlDbType.Bit, ParameterDirection.Input, IsAutoCollapseFilterPanel))
				plist.Add(ParameterHelper.CreateParameter("IsAutoCollapseLeftMenu", SqlDbType.Bit, ParameterDirection.Input, IsAutoCollapseLeftMenu))

				' The result is created before the connection opens, so each catch block below can
				' record its failure on it.
				Save = New ProcResult() With {.ProcName = "usp_Permissions_SaveDBUser_Options", .RootName = "DBUser_Options", .Parameters = plist, .ProcType = ZALRONOR.Common.DAL.Constants.Enums.ProcType.SAVE, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

				Call RENNONOR.ShowDALHourGlass?.Invoke()
				Dim dbConn As New Connection
				Dim cmd As SqlCommand
				Dim startTime As Long = DateTime.Now.Ticks
				Try
					dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
					cmd = New SqlCommand With {.Connection = dbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_SaveDBUser_Options), .CommandText = Save.ProcName}
					cmd.Parameters.AddRange(plist.ToArray())
					cmd.ExecuteNonQuery()
					' A null output becomes a general exception, which the catch below records
					' through Finalise instead of passing it to the caller.
					If cmd.Parameters("@DBUserID").Value Is DBNull.Value Then
						Throw New Exception("No value was returned for DBUserID")
					Else
						Save.ReturnValue = CType(cmd.Parameters("@DBUserID").Value, Int32?)
					End If
					Save.Finalise(errCode, startTime, Nothing, Nothing, Nothing)
				Catch sex As SqlException
					Save.Finalise(errCode, startTime, Nothing, Nothing, sex)
				Catch ex As Exception
					Save.Finalise(errCode, startTime, Nothing, ex, Nothing)
				Finally
					' This runs after success and failure alike, before the connection is closed.
					Call CacheExpiry.ExpireSaveRelatedCache()
					If Not dbConn Is Nothing Then
						Call dbConn.CloseConn()
					End If
					dbConn.Dispose()
				End Try
			Finally
				Call RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function

	End Class

End Namespace
