Imports System.Linq.Expressions
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Framework.AppDBCredentials
Imports ZALRONOR.Common.Helpers
Imports System.Text
Imports System.ComponentModel

Namespace Silos.DBUser_CheckPassword
Public Class API

#Region " Properties & Constructor "

	Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials
	''' <summary>
	''' Gathers server messages for one Execute call; it is replaced at the start of each call and
	''' passed to the result in the Finally block.
	''' </summary>
	Private _infoMessage As StringBuilder
	Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "DBUser_CheckPassword"

	''' <summary>
	''' Check to see if an item exists in the cache
	''' </summary>
	''' <param name="id">The CacheItemID</param>
	''' <returns>True if it exists otherwise False</returns>
	Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Sub New(ByVal appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

#End Region

#Region " Public Update Method "

	Public Function Execute(Optional ByVal DBUserID As Integer? = Nothing,
							Optional ByVal UserPassword As String = Nothing,
							Optional ByVal WebUID As Integer? = Nothing
							) As ZALRONOR.Common.DAL.Framework.ProcResult

		Dim params As New List(Of SqlClient.SqlParameter)
		Dim currentProcName As String = Nothing

		RENNONOR.LastActivityDateTime = Date.Now
		Try
			' InputOutput, so the procedure can write a user ID back, and that value becomes the
			' result's ReturnValue.
			params.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
			params.Add(Helpers.ParameterHelper.CreateParameter("UserPassword", SqlDbType.VarChar, ParameterDirection.Input, UserPassword))
			params.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

			' The parameter list carries the plain password value, and IsHideParameterText is set
			' on this result.
			Dim processResult As New ProcResult With {
					.ProcName = "usp_Permissions_ProcessDBUser_CheckPassword",
					.RootName = "DBUser_CheckPassword",
					.IsHideParameterText = True,
					.Parameters = params,
					.ProcType = ZALRONOR.Common.DAL.Constants.Enums.ProcType.PROCESS,
					.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
					}

			RENNONOR.ShowDALHourGlass?.Invoke()

			Dim cnn As New ZALRONOR.Common.DAL.Framework.Connection
			Dim cmd As New SqlClient.SqlCommand
			Dim startTicks As Long = Date.Now.Ticks

			Try
				_infoMessage = New StringBuilder
				cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
				cmd.Connection = cnn.Conn
				cmd.CommandType = CommandType.StoredProcedure
				cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_CheckPassword)
				cmd.CommandText = processResult.ProcName
				cmd.Parameters.AddRange(params.ToArray)

				' Attached before execution, so messages the connection raises while the procedure
				' runs are appended to _infoMessage.
				AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				cmd.ExecuteNonQuery()

				' A DBNull output maps to Nothing; any other value is unboxed into Integer?, and a
				' non-integer value would throw and be finalised as a general exception.
				If cmd.Parameters("@DBUserID").Value Is DBNull.Value Then
					processResult.ReturnValue = Nothing
				Else
					processResult.ReturnValue = DirectCast(cmd.Parameters("@DBUserID").Value, Integer?)
				End If

				processResult.Finalise(currentProcName, startTicks, Nothing, Nothing, Nothing)

			Catch ex As SqlClient.SqlException
				processResult.Finalise(currentProcName, startTicks, Nothing, Nothing, ex)
			Catch ex As Exception
				processResult.Finalise(currentProcName, startTicks, Nothing, ex, Nothing)
			Finally
				' Set in Finally, so any messages collected before a failure still reach the
				' caller.
				processResult.Information = _infoMessage
				' Connection is still Nothing if OpenConn threw before it was assigned, so the
				' handler is removed only when it could have been added.
				If cmd.Connection IsNot Nothing Then
					RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				End If
				' Runs whether the procedure succeeded or failed.
				CacheExpiry.ExpireProcessRelatedCache()
				If cnn IsNot Nothing Then cnn.CloseConn()
				cnn.Dispose()
				cmd.Dispose()
			End Try

			Return processResult

		Finally

			' Runs even if building the parameters throws, before the hourglass was ever shown.
			RENNONOR.HideDALHourGlass?.Invoke()

		End Try

	End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
        ' Each message becomes one line, in the order the connection raises them.
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class
End Namespace
