' Runs the purchase stock delivery stored procedure once per Execute call and wraps the outcome in
' a ProcResult. Execute builds one parameter per argument and opens a new connection from the
' constructor's credentials. It routes server info messages through Proc_InfoMessage into
' _infoMessage and reads back the purchase order ID the procedure writes out. On success or
' failure it then clears the related caches in CacheExpiry and disposes the connection and
' command. CacheExists and CacheItemList give the data layer access to this dataset's cache
' entries.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports System.Diagnostics.CodeAnalysis
Imports System.Text
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Helpers.Extensions
Imports ZALRONOR.Common.Helpers

Namespace Silos.Movement_PurchaseStockDelivery
    Public Class API

        ''' <summary>
        ''' Kept for the life of the instance; each Execute opens its own connection with these
        ''' values.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        ''' <summary>
        ''' Replaced at the start of each Execute, so after a call it holds only that call's server
        ''' messages before being attached to the result.
        ''' </summary>
        Private _infoMessage As StringBuilder

        ''' <summary>
        ''' Every argument is optional and is handed to CreateParameter as given, including Nothing.
        ''' For example, if the procedure sets the in/out PurchaseOrderID to 1001, ReturnValue is
        ''' 1001; if it leaves it NULL, ReturnValue is Nothing. Exceptions thrown before the inner
        ''' Try reach the caller. Exceptions from connecting, executing or reading the output go to
        ''' Finalise, and the result is still returned.
        ''' </summary>
        Public Function Execute(Optional DeliveryFromDate As DateTime? = Nothing, Optional DeliveryLocationID As Integer? = Nothing, Optional DeliveryQty As Decimal? = Nothing, Optional DeliveryStockLocationID As Integer? = Nothing, Optional DeliveryToDate As DateTime? = Nothing, Optional FaultyQty As Decimal? = Nothing, Optional NonDeliveryQty As Decimal? = Nothing, Optional Notes As String = Nothing, Optional PurchaseOrderID As Integer? = Nothing, Optional PurchaseOrderLineID As Integer? = Nothing, Optional PurchaseOrderNo As Integer? = Nothing, Optional RejectQty As Decimal? = Nothing, Optional SupplierID As Integer? = Nothing) As ProcResult
            Dim myParams As New List(Of SQLParameter)
            Dim myData As String = Nothing
            ' Stamped before any work, so a call that later fails still counts as activity.
            RENNONOR.LastActivityDateTime = Date.Now()
            Try
                myParams.Add(ParameterHelper.CreateParameter("DeliveryFromDate", SqlDbType.Date, ParameterDirection.Input, DeliveryFromDate))
                myParams.Add(ParameterHelper.CreateParameter("DeliveryLocationID", SqlDbType.Int, ParameterDirection.Input, DeliveryLocationID))
                myParams.Add(ParameterHelper.CreateParameter("DeliveryQty", SqlDbType.Decimal, ParameterDirection.Input, DeliveryQty))
                myParams.Add(ParameterHelper.CreateParameter("DeliveryStockLocationID", SqlDbType.Int, ParameterDirection.Input, DeliveryStockLocationID))
                myParams.Add(ParameterHelper.CreateParameter("DeliveryToDate", SqlDbType.Date, ParameterDirection.Input, DeliveryToDate))
                myParams.Add(ParameterHelper.CreateParameter("FaultyQty", SqlDbType.Decimal, ParameterDirection.Input, FaultyQty))
                myParams.Add(ParameterHelper.CreateParameter("NonDeliveryQty", SqlDbType.Decimal, ParameterDirection.Input, NonDeliveryQty))
                myParams.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
                myParams.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.InputOutput, PurchaseOrderID))
                myParams.Add(ParameterHelper.CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderLineID))
                myParams.Add(ParameterHelper.CreateParameter("PurchaseOrderNo", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderNo))
                myParams.Add(ParameterHelper.CreateParameter("RejectQty", SqlDbType.Decimal, ParameterDirection.Input, RejectQty))
                myParams.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
                Dim myResult As New ProcResult With
                    {
                    .ProcName = "usp_ProcessMovement_PurchaseStockDelivery",
                    .RootName = "Movement_PurchaseStockDelivery",
                    .Parameters = myParams,
                    .ProcType = Enums.ProcType.PROCESS,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    }
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim myDB As New Connection
                Dim myCMD As New SqlCommand
                ' Ticks are taken before the connection opens, so the elapsed time passed to
                ' Finalise includes connecting as well as running the procedure.
                Dim myStartTicks As Long = Date.Now().Ticks
                Try
                    _infoMessage = New StringBuilder
                    myDB.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    myCMD.Connection = myDB.Conn
                    myCMD.CommandType = CommandType.StoredProcedure
                    myCMD.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessMovement_PurchaseStockDelivery)
                    myCMD.CommandText = myResult.ProcName
                    myCMD.Parameters.AddRange(myParams.ToArray)
                    ' Attached before execution so that messages the procedure raises while
                    ' running are collected.
                    AddHandler myCMD.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    myCMD.ExecuteNonQuery()
                    'Retrieve value for PurchaseOrderID parameter
                    If myCMD.Parameters("@PurchaseOrderID").Value Is DBNull.Value Then
                        myResult.ReturnValue = Nothing
                    Else
                        myResult.ReturnValue = CType(myCMD.Parameters("@PurchaseOrderID").Value, Integer?)
                    End If
                    myResult.Finalise(myData, myStartTicks)
                Catch ex As SqlException
                    ' A SqlException goes in Finalise's fifth argument and any other exception in
                    ' the fourth, with the optional arguments between them left at their defaults.
                    myResult.Finalise(myData, myStartTicks, , , ex)
                Catch ex As Exception
                    myResult.Finalise(myData, myStartTicks, , ex)
                Finally
                    myResult.Information = _infoMessage
                    If myCMD.Connection IsNot Nothing Then
                        RemoveHandler myCMD.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Because this sits in Finally, dependent caches are dropped even when the
                    ' procedure failed part-way.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If myDB IsNot Nothing Then myDB.CloseConn()
                    myDB.Dispose()
                    myCMD.Dispose()
                End Try
                Return myResult
            Finally
                ' Runs on every exit from the outer Try, including exceptions thrown while the
                ' parameters were being built.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

        <SuppressMessage("Globalization", "CA1304:The behavior of 'System.Collections.Generic.IEnumerable<ZALRONOR.Common.DAL.Framework.CacheItem>.Where<ZALRONOR.Common.DAL.Framework.CacheItem>(System.Func<ZALRONOR.Common.DAL.Framework.CacheItem, bool>)' could vary based on the current user's locale settings. Replace this call in 'ZALRONOR.Common.DAL.Silos.Movement_PurchaseStockDelivery.API.CacheExists(System.Int64)' with a call to 'System.Collections.Generic.IEnumerable<TSource>.Where<TSource>(System.Func<TSource, bool>)', specify CultureInfo.CurrentCulture or specify CultureInfo.InvariantCulture depending on the need for, respectively, culture-sensitive or linguistic string comparison inside the 'Where<TSource>' method.", MessageId:="ZALRONOR.Common.DAL.Framework.CacheItem.Where(Of ZALRONOR.Common.DAL.Framework.CacheItem)(System.Func(Of ZALRONOR.Common.DAL.Framework.CacheItem,System.Boolean))")>
        Default Public ReadOnly Property CacheExists(ID as Long) as Boolean
            Get
                ' True only when exactly one cached item has this ID. With items 42 and 7,
                ' CacheExists(42) is True. An empty list gives False, and two items with ID 42
                ' give a count of 2 and so False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = ID).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Friend, so other code in the data layer can reach it, as the CacheExpiry classes do with
        ''' other datasets' lists.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        ''' <summary>
        ''' Cache container name for this dataset.
        ''' </summary>
        Friend Property CacheName As String = "Movement_PurchaseStockDelivery"
    End Class

End Namespace
