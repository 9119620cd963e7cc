' Runs usp_ProcessStockAllocation_StockDelivery for an optional purchase order and returns a
' ProcResult describing the run. Execute opens a connection from the constructor's credentials,
' captures server info messages via Proc_InfoMessage, and executes without reading rows. Its
' Finally block then clears the caches listed in this namespace's CacheExpiry and closes the
' connection.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.Helpers

Namespace Silos.StockAllocation_StockDelivery
 Public Class API

#Region " Constructors "

  Public Sub New(ByVal appDbCredentials As AppDBCredentials)
   _appDbCredentials = appDbCredentials
  End Sub

#End Region


  Private ReadOnly _appDbCredentials As AppDBCredentials
  Private _infoMessage As Text.StringBuilder

  Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "StockAllocation_StockDelivery"

#Region " Execute "

  Public Function Execute(Optional PurchaseOrderID As Nullable(Of Integer) = Nothing) As ProcResult
   Dim parameters As New List(Of SqlClient.SqlParameter)
   Dim errorMessage As String = Nothing

   RENNONOR.LastActivityDateTime = DateTime.Now

   Try
    ' The parameter is input only, so nothing is read back from it and ReturnValue stays unset.
    parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
    Dim retVal As New ProcResult With {.ProcName = "usp_ProcessStockAllocation_StockDelivery", .RootName = "StockAllocation_StockDelivery", .Parameters = parameters, .ProcType = Enums.ProcType.PROCESS, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

    If RENNONOR.ShowDALHourGlass IsNot Nothing Then RENNONOR.ShowDALHourGlass.Invoke()

    Dim conn As New Connection()
    Dim cmd As New SqlClient.SqlCommand()
    Dim startTicks As Long = DateTime.Now.Ticks
    Try
     _infoMessage = New System.Text.StringBuilder()
     conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
     cmd.Connection = conn.Conn
     cmd.CommandType = CommandType.StoredProcedure
     ' The timeout is looked up through this procedure's own enum entry rather than fixed here.
     cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessStockAllocation_StockDelivery)
     cmd.CommandText = retVal.ProcName
     cmd.Parameters.AddRange(parameters.ToArray())
     AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
     cmd.ExecuteNonQuery()
     retVal.Finalise(errorMessage, startTicks)
    Catch ex As SqlClient.SqlException
     retVal.Finalise(errorMessage, startTicks, sqlException:=ex)
    Catch ex As Exception
     retVal.Finalise(errorMessage, startTicks, exception:=ex)
    Finally
     retVal.Information = _infoMessage
     If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
     ' This calls the CacheExpiry class in this namespace. Because it sits in Finally, the listed
     ' caches are emptied after success or failure alike.
     CacheExpiry.ExpireProcessRelatedCache()
     If conn IsNot Nothing Then conn.CloseConn()
     conn.Dispose()
     cmd.Dispose()
    End Try

    Return retVal
   Finally
    ' The hourglass is hidden on every exit, including exceptions thrown before the inner Try,
    ' such as from parameter creation.
    If RENNONOR.HideDALHourGlass IsNot Nothing Then RENNONOR.HideDALHourGlass.Invoke()
   End Try
  End Function

  Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
   _infoMessage.AppendLine(e.Message)
  End Sub

#End Region


  Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
   Get
    ' The match is on CacheItemID and requires a count of exactly one, so an id stored twice reads
    ' as not cached.
    Return (CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1)
   End Get
  End Property

 End Class
End Namespace
