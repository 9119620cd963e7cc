Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Text
Imports System.Data
Imports ZALRONOR.Common.DAL.Constants

Namespace Silos.Movement_PopulateCurrentStock
''' <summary>
''' Runs usp_ProcessMovement_PopulateCurrentStock, then clears the stock caches built from the data
''' it changes.
''' </summary>
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	
	''' <summary>
	''' Create a new data layer API
	''' </summary>
	''' <param name="appDbCredentials">Fully populated connection credentials to the application database</param>
	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub
	
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "Movement_PopulateCurrentStock"
	
	''' <summary>
	''' Holds proc messages for the latest Execute on this instance. A new buffer is created at the
	''' start of each run.
	''' </summary>
	Private _infoMessage As StringBuilder
	
	''' <summary>
	''' Execute a SQL proc
	''' </summary>
	''' <param name="LocationID">Corresponds to same SQL parameter name in proc usp_ProcessMovement_PopulateCurrentStock</param>
	''' <param name="ProductID">Corresponds to same SQL parameter name in proc usp_ProcessMovement_PopulateCurrentStock</param>
	''' <param name="PurchaseOrderID">Corresponds to same SQL parameter name in proc usp_ProcessMovement_PopulateCurrentStock</param>
	''' <param name="StockLocationID">Corresponds to same SQL parameter name in proc usp_ProcessMovement_PopulateCurrentStock</param>
	''' <param name="IsOvernight">Corresponds to same SQL parameter name in proc usp_ProcessMovement_PopulateCurrentStock</param>
	''' <returns>ProcResult instance</returns>
	Public Function Execute(Optional LocationID As Integer? = Nothing, Optional ProductID As Integer? = Nothing, Optional PurchaseOrderID As Integer? = Nothing, Optional StockLocationID As Integer? = Nothing, Optional IsOvernight As Boolean = False) As ProcResult
		Dim sqlParams = New List(Of SqlParameter)
		Dim cacheKey As String = Nothing
		RENNONOR.LastActivityDateTime = Date.Now
		Try
			sqlParams.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
			sqlParams.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
			sqlParams.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
			sqlParams.Add(ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))
			sqlParams.Add(ParameterHelper.CreateParameter("IsOvernight", SqlDbType.Bit, ParameterDirection.Input, IsOvernight))
			
			Dim result As New ProcResult() With {
				.ProcName = "usp_ProcessMovement_PopulateCurrentStock",
				.RootName = "Movement_PopulateCurrentStock",
				.Parameters = sqlParams,
				.ProcType = Enums.ProcType.PROCESS,
				.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
			}
			RENNONOR.ShowDALHourGlass?.Invoke()
			Dim conn As New Connection()
			Dim sqlCommand As New SqlCommand()
			Dim commenced = DateTime.Now.Ticks

			Try
				' Created before the handler is attached, so messages raised during the proc have
				' somewhere to go.
				_infoMessage = New StringBuilder
				conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
				sqlCommand.Connection = conn.Conn
				sqlCommand.CommandType = CommandType.StoredProcedure
				sqlCommand.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessMovement_PopulateCurrentStock)
				sqlCommand.CommandText = result.ProcName
				sqlCommand.Parameters.AddRange(sqlParams.ToArray)
				AddHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
				sqlCommand.ExecuteNonQuery()
				result.Finalise(cacheKey, commenced)
			Catch ex As SqlException
				result.Finalise(cacheKey, commenced, , , ex)
			Catch exAny As Exception
				result.Finalise(cacheKey, commenced, , exAny)
			Finally
				' Assigned on success and on failure, so callers also see messages raised before
				' an error. This Finally also clears the related caches whether or not the proc
				' succeeded.
				result.Information = _infoMessage
				If sqlCommand.Connection IsNot Nothing Then RemoveHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
				
				'--------------------------------------------------------------------------------
				' Clear Process related caches
				'--------------------------------------------------------------------------------
				CacheExpiry.ExpireProcessRelatedCache()
				
				If conn IsNot Nothing Then conn.CloseConn()
				conn.Dispose()
				sqlCommand.Dispose()
			End Try
			Return result
		Finally
			' Runs on every exit, including when building parameters fails before the hourglass is
			' shown.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function
	
	''' <summary>
	''' Collects PRINT output and other informational messages from the proc for result.Information.
	''' </summary>
	Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
		_infoMessage.AppendLine(e.Message)
	End Sub
		
	''' <summary>
	''' Check if a cache item exists
	''' </summary>
	''' <param name="id">ID returned from a previous call to the Get function.</param>
	''' <returns>true if an item exists in the cache for the corresponding id; Otherwise false</returns>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only when exactly one cached item carries this id.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property
End Class
End Namespace
