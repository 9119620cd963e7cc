' Runs usp_ProcessStockAllocation_Correction as a process call and wraps the outcome in a
' ProcResult. Execute opens a connection with the constructor's credentials and gathers server
' info messages through Proc_InfoMessage into a per-call buffer. It reads the MovementID output
' back as the return value. In every case it then expires the process-related caches and closes
' the connection, and the RENNONOR hourglass callbacks surround the whole call.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.Helpers

Namespace Silos.StockAllocation_Correction
 Public Class API

#Region " Constructors "

  Public Sub New(ByVal appDbCredentials As AppDBCredentials)
   _appDbCredentials = appDbCredentials
  End Sub

#End Region


  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' This buffer is replaced at the start of each Execute, and it must exist before the handler
  ''' that appends to it is attached.
  ''' </summary>
  Private _infoMessage As Text.StringBuilder

  Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "StockAllocation_Correction"

#Region " Execute "

  Public Function Execute(Optional MovementID As Nullable(Of Integer) = Nothing) As ProcResult
   Dim parameters As New List(Of SqlClient.SqlParameter)
   Dim errorMessage As String = Nothing

   RENNONOR.LastActivityDateTime = DateTime.Now

   Try
    ' This is an InputOutput parameter, so the value passed in is sent to the procedure and
    ' whatever the procedure leaves in it is read back afterwards.
    parameters.Add(Helpers.ParameterHelper.CreateParameter("MovementID", SqlDbType.Int, ParameterDirection.InputOutput, MovementID))
    Dim retVal As New ProcResult With {.ProcName = "usp_ProcessStockAllocation_Correction", .RootName = "StockAllocation_Correction", .Parameters = parameters, .ProcType = Enums.ProcType.PROCESS, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

    If RENNONOR.ShowDALHourGlass IsNot Nothing Then RENNONOR.ShowDALHourGlass.Invoke()

    Dim conn As New Connection()
    Dim cmd As New SqlClient.SqlCommand()
    Dim startTicks As Long = DateTime.Now.Ticks
    Try
     _infoMessage = New System.Text.StringBuilder()
     conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
     cmd.Connection = conn.Conn
     cmd.CommandType = CommandType.StoredProcedure
     cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessStockAllocation_Correction)
     cmd.CommandText = retVal.ProcName
     cmd.Parameters.AddRange(parameters.ToArray())
     AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
     cmd.ExecuteNonQuery()
     ' A SQL NULL output arrives as DBNull.Value, which cannot be cast to Nullable(Of Integer), so
     ' it becomes Nothing. Otherwise a boxed Integer such as 42 unboxes to 42. The "@MovementID"
     ' lookup needs the created parameter to carry that name.
     If cmd.Parameters("@MovementID").Value Is DBNull.Value Then
      retVal.ReturnValue = Nothing
     Else
      retVal.ReturnValue = DirectCast(cmd.Parameters("@MovementID").Value, Nullable(Of Integer))
     End If
     retVal.Finalise(errorMessage, startTicks)
    Catch ex As SqlClient.SqlException
     retVal.Finalise(errorMessage, startTicks, sqlException:=ex)
    Catch ex As Exception
     retVal.Finalise(errorMessage, startTicks, exception:=ex)
    Finally
     retVal.Information = _infoMessage
     If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
     CacheExpiry.ExpireProcessRelatedCache()
     If conn IsNot Nothing Then conn.CloseConn()
     conn.Dispose()
     cmd.Dispose()
    End Try

    Return retVal
   Finally
    If RENNONOR.HideDALHourGlass IsNot Nothing Then RENNONOR.HideDALHourGlass.Invoke()
   End Try
  End Function

  Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
   _infoMessage.AppendLine(e.Message)
  End Sub

#End Region


  Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
   Get
    ' The result is True only when exactly one cached item has this id, so both no match and a
    ' duplicated id give False.
    Return (CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1)
   End Get
  End Property

 End Class
End Namespace
