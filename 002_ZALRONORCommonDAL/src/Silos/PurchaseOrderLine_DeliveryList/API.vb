Imports System.Collections.Concurrent
Imports ZALRONOR.Common.Helpers

Namespace Silos.PurchaseOrderLine_DeliveryList
''' <summary>
''' Holds the cached results of usp_GetPurchaseOrderLine_DeliveryList for this instance. Get reuses
''' a matching live item, or runs the procedure and caches what it returns.
''' </summary>
Public Class API

#Region " Constructor(s), class variable(s), propert(ies) and indexer(s) "

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PurchaseOrderLine_DeliveryList"

    ''' <summary>
    ''' True only when exactly one item has this id, so both zero and duplicate ids give False. Ids
    ''' come from Date.Now.Ticks at load time.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            'Thread safe LINQ query to return if item exists in the BlockingCollection
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Main Public method(s) - Get(s) "

    '''<remark>DataTable may or may not have records. Checked for at higher layers</remark>
    Public Function [Get](Optional ByVal DeliveryStatusID As Integer? = Nothing, Optional PurchaseOrderID As Integer? = Nothing) As CacheItem
        ' Starts with only the request's filters and no MasterData. A Nothing MasterData after the
        ' search is what tells the code below to load from the database.
        Dim newItem As New CacheItem(DeliveryStatusID, PurchaseOrderID)     'This will be the new entry (if required)
        ' Finalise receives this value. Nothing in this method assigns it, so it is Nothing at
        ' each call.
        Dim procName As String = Nothing            'This cannot be present in newItem before as the item may already exist

        'Control HourGlass via event call up to outer layer
        RENNONOR.LastActivityDateTime = Date.Now

        ' The Finally below hides the hourglass on every exit: normal return, the early failure
        ' return, or an exception.
        Try

            'Remove all expired items (this is a type of garbage collection)
            'Each item present is taken once from the head and put back at the tail only if still live
            Dim itemCount As Integer = CacheItemList.Count
            For i As Integer = 1 To itemCount
                Dim toCheck As CacheItem = Nothing
                If Not CacheItemList.TryTake(toCheck) Then Exit For
                If toCheck.ExpiryDateTime > Date.Now Then CacheItemList.Add(toCheck)
            Next

            'Thread safe LINQ query to find eligible data - Order by descending is essentially finding the latest item added, if more than one exists
            For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                'Look for a match on simple single-object properties (if requested) and UDTT objects that are cache flag only (if present)
                If cachedItem.IsMaxRows Then
                    'We have data but may not have all of it if MAXROWS set to a lower rowcount than desired
                    If GeneralHelpers.ExactMatch(cachedItem.DeliveryStatusID, DeliveryStatusID) AndAlso
                            GeneralHelpers.ExactMatch(cachedItem.PurchaseOrderID, PurchaseOrderID) Then
                        'We have a match on our simple parameter(s) and UDTT against 1 or more cache flagged UDTTs, or we have ALL data
                        newItem = cachedItem
                        ' The first match wins, and the ordering puts the item with the latest
                        ' expiry first.
                        Exit For
                    End If

                Else

                    'We have ALL data, use to apply riteria and Return LINQ
                    If cachedItem.DeliveryStatusID Is Nothing OrElse GeneralHelpers.ExactMatch(cachedItem.DeliveryStatusID, DeliveryStatusID) Then
                        ' An item loaded without a DeliveryStatusID holds every status, so it can
                        ' serve any status request and ApplyLinq narrows it afterwards. E.g.
                        ' cached (Nothing, 42) serves request (3, 42). Truncated max-rows items
                        ' above need an exact match on both filters, because narrowing a cut-down
                        ' set could miss rows.
                        If GeneralHelpers.ExactMatch(cachedItem.PurchaseOrderID, PurchaseOrderID) Then
                            'We have a match on our simple parameter(s) and UDTT against 1 or more cache flagged UDTTs, or we have ALL data
                            newItem = cachedItem
                            Exit For
                        End If
                    End If

                End If
            Next

            With newItem

                'Cache is replaced wholesale - not modified, therefore if the collection exists, all data has been returned and is correct
                'to filter upon further for this request.
                If .MasterData Is Nothing Then

                    'No cache item in the cache collection exists
                    'Add to the collection, then use LINQ to get the data below to return
                    .CacheItemID = Date.Now.Ticks
                    .ProcName = "usp_GetPurchaseOrderLine_DeliveryList"
                    .RootName = "PurchaseOrderLine_DeliveryList"

                    'Get settings for Cache Item from appsettings (except performance log threshold, evaluated at Logging level)
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    ' The same key, 15627, is passed as is to all three settings lookups. Changing
                    ' it moves timeout, expiry and row limit together.
                    .QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_DeliveryList)
                    .CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_DeliveryList)
                    .MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_DeliveryList)

                    'PROCEDURE CALL TO FILL TABLE - Use ONLY Parameters that will be used to call DB
                    Dim dalc As New DAL.Framework.Connection
                    Dim SQLcmd As SqlClient.SqlCommand
                    Dim SQLda As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    ' Taken before the connection opens, so the logged time includes connecting as
                    ' well as the fill.
                    Dim startTickCount As Long = Date.Now.Ticks

                    'Copy SQL parameters from object to the Item class
                    .Parameters = .SQLParameters

                    ' Neither catch rethrows. The exception goes to Finalise, and the caller
                    ' learns of the failure only through Success.
                    Try

                        'HourGlass event up to calling instance layer via the Global (RENNONOR) static shared class
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        'Open connection to the DB
                        '==========================
                        dalc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                        _appDbCredentials.UserName, _appDbCredentials.Password)

                        'Create a new command passing the SQLconnection object
                        '=====================================================
                        SQLcmd = New SqlClient.SqlCommand With {
                                .Connection = dalc.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = newItem.QueryTimeout,
                                .CommandText = newItem.ProcName
                            }

                        'Add the parameters - Paramterised Query - use SQLparameters as they contain data to pull from 
                        '=============================================================================================
                        SQLcmd.Parameters.AddRange(.SQLParameters.ToArray)

                        'Assign the Command to be run to the Data Adapter Select Command
                        '================================================================
                        SQLda.SelectCommand = SQLcmd

                        'Execute the Stored Procedure to fill the Data Table
                        '====================================================
                        dt.BeginLoadData()
                        ' The procedure runs here. BeginLoadData suspends notifications and
                        ' constraints until EndLoadData.
                        SQLda.Fill(dt)
                        dt.EndLoadData()

                        'Check for Max Rows
                        '==================
                        Dim maxRowCount As Integer = dt.Rows.Count
                        ' A Nothing MaxRows makes this comparison Nothing, which If treats as
                        ' False, so nothing is cut. E.g. MaxRows 500 with 620 rows returned keeps
                        ' the first 500 and sets IsMaxRows.
                        If maxRowCount > .MaxRows Then
                            .IsMaxRows = True
                            ' CopyToDataTable throws on an empty sequence, so a MaxRows of 0 ends
                            ' in the general catch rather than an empty table.
                            dt = dt.AsEnumerable.Take(.MaxRows.Value).CopyToDataTable
                        End If

                        'This is a new item so accept the master data in the Cache/Item
                        '==============================================================
                        .MasterData = dt

                        'Add the newly returned item to the collection
                        '=============================================
                        CacheItemList.Add(newItem)

                        'PERFORMANCE LOG INITIALISATION
                        '==============================
                        .Finalise(procName, startTickCount)

                    Catch ex As SqlClient.SqlException
                        ' SqlException is passed in a different argument position from other
                        ' exceptions, so Finalise can tell them apart.
                        .Finalise(procName, startTickCount, , , ex)

                    Catch ex As Exception
                        .Finalise(procName, startTickCount, , ex)

                    Finally
                        'DB CLEANUP
                        '==========
                        If dalc IsNot Nothing Then dalc.CloseConn()
                        dalc.Dispose()
                        SQLda.Dispose()

                    End Try

                    ' A failed load skips the max-rows event and ApplyLinq and hands back the raw
                    ' item. If the failure came before the Add, nothing was cached, and the next
                    ' call goes to the database again.
                    If Not .Success Then
                        Return newItem
                    End If

                End If

                'Use LINQ here on the existing item (including updating LinqTickCount) to return all or some via
                'the DataTable property exposed by the <Item>.ApplyLinq method
                '============================================================================================
                If .IsMaxRows Then
                    'Send an event up to ensure the host app can make a decision as regards hitting MaxRows
                    'Do not action any reload as it happens in the load method
                    RENNONOR.HandleDALIsMaxRows?.Invoke(newItem)
                End If

                ' Callers get a new item with its own table, not the cached one, so filtering
                ' never changes what is held in the cache.
                Return newItem.ApplyLinq(DeliveryStatusID)

            End With

        Finally

            'Hide the hourglass for this app using the application/form static variable/object
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

#End Region

End Class
End Namespace
