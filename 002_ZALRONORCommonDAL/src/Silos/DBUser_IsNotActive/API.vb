' Runs one save stored procedure for a DBUserID and returns a ProcResult that holds the value the
' procedure writes back to that parameter. The caller's credentials are captured once in the
' constructor and used to open a new connection on each Save. The hourglass callbacks bracket the
' database work. Failures are recorded in the returned ProcResult through Finalise rather than
' thrown. Save never fills CacheItemList in this class, so CacheExists depends on entries added
' elsewhere.
Imports System.Collections.Concurrent

Namespace Silos.DBUser_IsNotActive
	Public Class API
		
		Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

		''' <summary>
		''' Used to break down what constitutes a cache hit/miss
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)
		Friend Property CacheName As String = "DBUser_IsNotActive"

		''' <summary>
		''' True only when exactly one cached item has the id; two entries with the same id give
		''' False, as does an empty list.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return (From item In Me.CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials
)
			Me._appDbCredentials = appDbCredentials
		End Sub
		
		Public Function Save(DBUserID As Integer?) As ZALRONOR.Common.DAL.Framework.ProcResult
			Dim queryParameters As New List(Of SqlClient.SqlParameter)
			Dim dataDictionary As String = Nothing

			' Every Save call updates the shared activity timestamp before doing any database
			' work.
			ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

			Try
				' The parameter is InputOutput, so the procedure can replace the passed ID. A
				' Nothing DBUserID is still sent, and its value is read back after execution.
				queryParameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))

				Dim result As New ZALRONOR.Common.DAL.Framework.ProcResult() With {
				.ProcName = "usp_Permissions_SaveDBUser_IsNotActive",
				.RootName = "DBUser_IsNotActive",
				.Parameters = queryParameters,
				.ProcType = ZALRONOR.Common.DAL.Constants.Enums.ProcType.SAVE, .PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold}

				ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
				Using DBConn As New ZALRONOR.Common.DAL.Framework.Connection
					Dim SQLCmd As SqlClient.SqlCommand, startTicks As Long = DateTime.Now.Ticks

					Try
						DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

						SQLCmd = New SqlClient.SqlCommand With {
						.Connection = DBConn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_SaveDBUser_IsNotActive),
						.CommandText = result.ProcName
					}
						SQLCmd.Parameters.AddRange(queryParameters.ToArray)

						SQLCmd.ExecuteNonQuery()

						' A null output is raised as an exception here. The Catch ex block below
						' records it in the result, so the caller gets a failed ProcResult and not
						' a thrown error.
						If SQLCmd.Parameters("@DBUserID").Value Is DBNull.Value Then
							Throw New Exception("No value was returned for DBUserID")
						End If

						result.ReturnValue = SQLCmd.Parameters("@DBUserID").Value

						result.Finalise(dataDictionary, startTicks)
					Catch sqlEx As SqlClient.SqlException
						result.Finalise(dataDictionary, startTicks, sqlException:=sqlEx)
					Catch ex As Exception
						result.Finalise(dataDictionary, startTicks, exception:=ex)
					Finally
						' This is in Finally, so the related cache expiry runs after every
						' attempt, including failed ones, and it runs before the connection is
						' closed.
						CacheExpiry.ExpireSaveRelatedCache()
						DBConn.CloseConn()
					End Try
				End Using

				Return result

			Finally
				ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class
End Namespace
