' Reads the database security group list through usp_Permissions_GetDBSecurityGroup and keeps
' results in an in-memory cache of CacheItem entries. Get first discards expired entries, then
' looks for a cached item that can serve the requested IsUserDefined flag. Only when none has data
' does it run the procedure, capping the rows at a configured maximum and caching the new item.
' The result always passes through CacheItem.ApplyLinq, which returns a new item with a new table
' filtered for the request, so callers never hold the cached DataTable itself. The Fields module
' names the result columns.
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.DBSecurityGroup

    Public Class API

        Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

        Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String

        ''' <summary>
        ''' True only when exactly one cached item carries this ID. Items get their ID from
        ''' DateTime.Now.Ticks when fetched, so a caller checks by that tick value.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
            CacheItemList = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
            CacheName = "DBSecurityGroup"
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional IsUserDefined As Boolean = False) As CacheItem

            ' Starts as an empty request item. It is used for the fetch unless the cache search
            ' below replaces it with a cached item.
            Dim processCacheItem As CacheItem = New CacheItem(IsUserDefined)
            Dim parentCacheItemIDToExpire As String = Nothing

            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = System.DateTime.Now

            Try

                ' Each item is taken once; it is added back unless its ExpiryDateTime is now or past.
                For n = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > System.DateTime.Now Then CacheItemList.Add(item)
                Next

                ' The newest-expiring match wins. A truncated item (IsMaxRows) is reused only when
                ' GeneralHelpers.ExactMatch accepts its flag against the request. A complete item
                ' is skipped only when it was fetched with True and False is requested. So an item
                ' fetched with False serves both requests, and ApplyLinq narrows it for a True
                ' request.
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.IsUserDefined, IsUserDefined) Then
                            processCacheItem = item
                            Exit For
                        End If
                    Else
                        If item.IsUserDefined AndAlso item.IsUserDefined <> IsUserDefined Then
                            Continue For
                        End If
                        processCacheItem = item
                        Exit For
                    End If
                Next

                ' Missing MasterData means no usable cached data was found, so the procedure is
                ' run and its result becomes a new cache entry.
                If processCacheItem.MasterData Is Nothing Then

                    ' The tick value becomes the item's ID, the value CacheExists later compares
                    ' against.
                    processCacheItem.CacheItemID = System.DateTime.Now.Ticks
                    processCacheItem.ProcName = "usp_Permissions_GetDBSecurityGroup"
                    processCacheItem.RootName = "DBSecurityGroup"
                    processCacheItem.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                    processCacheItem.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBSecurityGroup)
                    processCacheItem.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBSecurityGroup)
                    processCacheItem.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBSecurityGroup)

                    Dim conn As ZALRONOR.Common.DAL.Framework.Connection = New ZALRONOR.Common.DAL.Framework.Connection
                    Dim sqlCommand As System.Data.SqlClient.SqlCommand
                    Dim sqlAdapter As System.Data.SqlClient.SqlDataAdapter = New System.Data.SqlClient.SqlDataAdapter
                    Dim masterDataTable As System.Data.DataTable = New System.Data.DataTable
                    Dim startTicks As Long = System.DateTime.Now.Ticks

                    ' SQLParameters builds new SqlParameter objects on each read. The list stored
                    ' here and the one added to the command below are separate instances, so no
                    ' parameter object sits in two collections.
                    processCacheItem.Parameters = processCacheItem.SQLParameters
                    Try

                        ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        sqlCommand = New System.Data.SqlClient.SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = System.Data.CommandType.StoredProcedure,
                            .CommandTimeout = processCacheItem.QueryTimeout,
                            .CommandText = processCacheItem.ProcName
                        }

                        sqlCommand.Parameters.AddRange(processCacheItem.SQLParameters.ToArray)
                        sqlAdapter.SelectCommand = sqlCommand
                        masterDataTable.BeginLoadData()
                        sqlAdapter.Fill(masterDataTable)
                        masterDataTable.EndLoadData()

                        Dim rowCount As Integer = masterDataTable.Rows.Count
                        ' With MaxRows 500 and 620 rows returned, the first 500 are kept and the
                        ' item is flagged IsMaxRows. If MaxRows has no value, the comparison
                        ' yields Nothing, which If treats as False, so no truncation happens.
                        If rowCount > processCacheItem.MaxRows Then
                            processCacheItem.IsMaxRows = True
                            masterDataTable = masterDataTable.AsEnumerable.Take(processCacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        processCacheItem.MasterData = masterDataTable

                        ' Only a successful fill reaches this point, so a failed fetch never
                        ' enters the cache.
                        CacheItemList.Add(processCacheItem)

                        processCacheItem.Finalise(parentCacheItemIDToExpire, startTicks)

                    Catch sqlEx As System.Data.SqlClient.SqlException
                        processCacheItem.Finalise(parentCacheItemIDToExpire, startTicks, Nothing, Nothing, sqlEx)
                    Catch ex As System.Exception
                        processCacheItem.Finalise(parentCacheItemIDToExpire, startTicks, Nothing, ex)
                    Finally
                        If Not conn Is Nothing Then conn.CloseConn()
                        conn.Dispose()
                        sqlAdapter.Dispose()

                    End Try

                    ' A failed fetch is returned as is, skipping the max-rows callback and the
                    ' filtering.
                    If Not processCacheItem.Success Then
                        Return processCacheItem
                    End If

                End If

                ' Fires for truncated data whether it came from the cache or a fresh fetch, and
                ' only if a handler is assigned.
                If processCacheItem.IsMaxRows Then ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(processCacheItem)
                Return processCacheItem.ApplyLinq(IsUserDefined)

            Finally

                ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

    Public Class CacheExpiry

    End Class

    ''' <summary>
    ''' Extends the framework cache item with the IsUserDefined flag used both as the procedure
    ''' parameter and as the filter in ApplyLinq.
    ''' </summary>
    Public Class CacheItem : Inherits ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property IsUserDefined As Boolean

        ''' <summary>
        ''' Built fresh on every read with a single Bit parameter named IsUserDefined, carrying this
        ''' item's current flag.
        ''' </summary>
        Public ReadOnly Property SQLParameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
            Get
                Dim returnValue As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter) = New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
                returnValue.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsUserDefined", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsUserDefined))
                Return returnValue
            End Get
        End Property

        Public ReadOnly Property LinqParameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
            Get
                Dim returnValue As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter) = New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
                returnValue.AddRange(SQLParameters)
                Return returnValue
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(IsUserDefined As Boolean)
            Me.IsUserDefined = IsUserDefined
        End Sub

        ''' <summary>
        ''' Builds the returned item from this cached one. It copies the identity and expiry fields
        ''' and takes the requested flag, which replaces the constructor's value on the next line.
        ''' It then gives the new item its own DataTable, so changes by the caller never reach the
        ''' cache.
        ''' </summary>
        Public Function ApplyLinq(IsUserDefined As Boolean) As CacheItem
            Dim returnValue As CacheItem

            returnValue = New CacheItem(Me.IsUserDefined)

            returnValue.IsUserDefined = IsUserDefined

            returnValue.CacheItemID = CacheItemID
            returnValue.CacheExpiryMins = CacheExpiryMins
            returnValue.ExpiryDateTime = ExpiryDateTime
            returnValue.ProcName = ProcName
            returnValue.RootName = RootName

            ' LinqParameters always holds the IsUserDefined parameter, so this filtering branch is
            ' the one taken.
            If (LinqParameters IsNot Nothing) AndAlso (LinqParameters.Count > 0) Then
                Dim query As IEnumerable(Of DataRow)

                Try
                    ' For a False request every row passes. For a True request only rows whose
                    ' ISUSERDEFINED column is true remain, so 4 of 10 rows flagged true gives a
                    ' 4-row table.
                    query = From row In MasterData Where
                        (Not returnValue.IsUserDefined OrElse (returnValue.IsUserDefined AndAlso row.Field(Of Boolean)(Fields.ISUSERDEFINED)))
                        Select row

                Catch ex As Exception
                    Throw New System.Exception("Linq filtering exception for DBSecurityGroup", ex)
                End Try

                If (query IsNot Nothing) AndAlso (query.Count > 0) Then
                    returnValue.MasterData = query.CopyToDataTable
                Else
                    ' CopyToDataTable throws on an empty sequence, so an empty match returns Clone
                    ' instead, which has the columns but no rows.
                    returnValue.MasterData = MasterData.Clone
                End If

            Else
                returnValue.MasterData = MasterData.Copy
            End If

            Return returnValue

        End Function

    End Class

    ''' <summary>
    ''' Column names in MasterData rows. ApplyLinq reads ISUSERDEFINED through this module.
    ''' </summary>
    Public Module Fields

        Public ADMINNAME As String = "ADMINNAME"
        Public ISUSERDEFINED As String = "ISUSERDEFINED"
        Public MENUSECTIONID As String = "MENUSECTIONID"
        Public MENUSECTIONNAME As String = "MENUSECTIONNAME"
        Public SECURITYGROUPID As String = "SECURITYGROUPID"
        Public SECURITYGROUPNAME As String = "SECURITYGROUPNAME"
        Public SORTORDER As String = "SORTORDER"
        Public ISUNIVERSALFULLACCESS As String = "ISUNIVERSALFULLACCESS"
        Public ISUNIVERSALREADONLY As String = "ISUNIVERSALREADONLY"
        Public ISSYSTEM As String = "ISSYSTEM"

    End Module

End Namespace
