Imports ZALRONOR.Common.DAL.Framework
Imports System.Data.SqlClient

Namespace Silos.DBUser_Disable
	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials

		''' <summary>
		''' Shared by every call on this instance and replaced at the start of each execution, so it
		''' only holds the latest call's messages.
		''' </summary>
		Private _infoMessage As Text.StringBuilder ' required in case PRINT statements are used, to capture PRINT output from SPROC call
		' ReSharper disable once UnusedAutoPropertyAccessor.Global
		' ReSharper disable once MemberCanBePrivate.Global
		Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem) ' store received DBUser_Disable items here
		Friend Property CacheName As String = "DBUser_Disable"

		' ReSharper disable once UnusedMember.Global
		Default Public ReadOnly Property CacheExists(ByVal [id] As Long) As Boolean
			Get
				' True only when exactly one cached item has this ID. No match gives False, and so
				' do duplicate IDs.
				Return CacheItemList.Where(Function(item) item.CacheItemID = [id]).Count() = 1
			End Get
		End Property

		' ReSharper disable once MemberCanBeProtected.Global
		' ReSharper disable once MemberCanBePrivate.Global
		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

        ''' <summary>
        ''' SQL and other exceptions are recorded on the returned ProcResult through Finalise
        ''' instead of being thrown to the caller.
        ''' </summary>
        Public Function Execute(Optional ByVal DBUserID As Integer? = Nothing) As ProcResult
            Dim theseParams As New Generic.List(Of SqlParameter)
            Dim theseWhereClauses As String = Nothing '  arbitrary clauses, which apply only to a select query from a cache table

            Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' ### BEGIN CODE INJECTION ###
                ' ### USP_Permissions_ProcessDBUser_Disable ###
                theseParams.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))

                ' ### END CODE INJECTION ###

                Dim result = New ProcResult() With {
                    .ProcName = "usp_Permissions_ProcessDBUser_Disable", .RootName = "DBUser_Disable",
                    .Parameters = theseParams, .ProcType = Constants.Enums.ProcType.PROCESS,
                    .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                }

                Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim newcon As New Connection

                Dim searchCommand = New SqlCommand

                ' Captured before the connection opens, so the timing passed to Finalise includes
                ' connection time as well as procedure time.
                Dim startTicks = Date.Now.Ticks
                _infoMessage = New System.Text.StringBuilder
                Try
                    newcon.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    searchCommand.Connection = newcon.Conn
                    searchCommand.CommandType = CommandType.StoredProcedure ' only for SPROC interaction
                    searchCommand.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_Disable) ' see Schema.sql, this is for SPROC interaction
                    searchCommand.CommandText = result.ProcName ' for SPROC and TABLE direct
                    searchCommand.Parameters.AddRange(theseParams.ToArray)

                    ' Attached before ExecuteNonQuery so PRINT and other info messages raised
                    ' during the procedure are captured.
                    AddHandler searchCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    searchCommand.ExecuteNonQuery()
                    result.Finalise(theseWhereClauses, startTicks, Nothing, Nothing, Nothing)
                Catch sqlEx As SqlException
                    ' SqlException goes in the last argument, while other exceptions use the one
                    ' before it.
                    result.Finalise(theseWhereClauses, startTicks, Nothing, Nothing, sqlEx)
                Catch ex As Exception
                    result.Finalise(theseWhereClauses, startTicks, Nothing, ex, Nothing)
                Finally
                    ' Assigned in Finally so messages received before a failure are still returned
                    ' with the result.
                    result.Information = _infoMessage
                    If searchCommand.Connection IsNot Nothing Then
                        ' Detached so the handler does not stay attached to the connection after
                        ' this call.
                        RemoveHandler searchCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Runs in Finally, so caches are expired even when the procedure call failed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    ' ### CACHE EXPIRY - END
                    If newcon IsNot Nothing Then newcon.CloseConn() ' here to ensure the connection closes, if there is no Dispose
                    newcon.Dispose()
                    searchCommand.Dispose()
                End Try

                Return result

            Finally
                ' Pairs with ShowDALHourGlass. The outer Finally hides it even if building the
                ' parameters throws.
                Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
			' The business layer process has returned an info message - this could be an error or other information
			_infoMessage.AppendLine(e.Message)
		End Sub
	End Class
End Namespace
