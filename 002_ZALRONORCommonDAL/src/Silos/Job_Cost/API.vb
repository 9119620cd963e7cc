Namespace Silos.Job_Cost


  ''' <summary>
  ''' Serves Job_Cost data from earlier results held in memory, or calls usp_GetJob_Cost when no
  ''' cached result fits the request.
  ''' </summary>
  Public Class API

    Private ReadOnly _appDbCredentials As Common.DAL.Framework.AppDBCredentials
    'These are the items that are currently held in the cache. This is only ever accessed directly by the specific silo and not by the user.
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Job_Cost"

    ''' <summary>
    ''' True only when exactly one cached item has this id. No match or duplicates give False.
    ''' </summary>
    ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item In CacheItemList
                       Where item.CacheItemID = id).Count = 1
      End Get
    End Property


    Public Sub New(appDbCredentials As Common.DAL.Framework.AppDBCredentials)
      Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' This will take data from the Cache if the Cache exists or is requested. Else it will access the database and return the data.
    ''' It will then update the Cache if required. Cache can be turned off in the database, on an item by item basis. 
    ''' </summary>
    ''' <param name="ClientID">Filter</param>
    ''' <returns>datatable containing the thus far unfavoured data model. Some basic formatting is provided.</returns>
    ''' <remarks></remarks>
    Public Function [Get](Optional ClientID As Nullable(Of Integer) = Nothing, Optional CostTypeID As Nullable(Of Integer) = Nothing, Optional JobID As Nullable(Of Integer) = Nothing) As CacheItem

      ' MasterData stays Nothing unless a cached match replaces this item, which is what triggers
      ' the database fetch below.
      Dim item As New CacheItem(ClientID, CostTypeID, JobID)

      Dim errmsg As String = Nothing

      Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        ' Expired items are removed before matching, so an expired entry is never handed out.
        For i As Integer = 1 To CacheItemList.Count ' This is included to keep the cacheitemlist small, otherwise it could become very large.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then
            CacheItemList.Add(taken)
          End If
        Next

        'look for a cache item IF the cache is turned on for this stored proc.
        For Each ci As CacheItem In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)
          ' A truncated item holds only part of the data, so it is reused only for an identical
          ' request. A full item cached without a CostTypeID holds every cost type and is narrowed
          ' in ApplyLinq. Newest expiry is tried first.
          If ci.IsMaxRows Then
            If ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(ci.ClientID, ClientID) AndAlso ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(ci.CostTypeID, CostTypeID) AndAlso ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(ci.JobID, JobID) Then '' Implement filtering here and below. This is required if this class is called directly, not just a returned collection.
              item = ci
              Exit For
            End If
          Else
            If ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(ci.ClientID, ClientID) Then
              If (Not ci.CostTypeID.HasValue OrElse ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(ci.CostTypeID, CostTypeID)) Then
                If ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(ci.JobID, JobID) Then
                  item = ci
                  Exit For
                End If
              End If
            End If
          End If

        Next

        ' Nothing here means no cached item matched.
        If item.MasterData Is Nothing Then

          item.CacheItemID = Now.Ticks
          item.ProcName = "usp_GetJob_Cost"
          item.RootName = "Job_Cost"
          item.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
          item.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetJob_Cost)
          item.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetJob_Cost)
          item.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetJob_Cost)

          Dim conn As New ZALRONOR.Common.DAL.Framework.Connection

          Dim cmd As SqlClient.SqlCommand
          Dim adp As New SqlClient.SqlDataAdapter
          Dim table As New DataTable

          ' Taken before the connection opens, so the time passed to Finalise includes connecting.
          Dim calledTicks As Long = Date.Now.Ticks

          item.Parameters = item.SQLParameters

          Try

            ' The handler may be unset. The matching hide call sits in the outer Finally, so it
            ' runs on every path, cache hits included.
            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            conn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password)
            cmd = New SqlClient.SqlCommand
            cmd.Connection = conn.Conn
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandTimeout = item.QueryTimeout

            cmd.CommandText = item.ProcName
            cmd.Parameters.AddRange(item.SQLParameters.ToArray)
            adp.SelectCommand = cmd

            ''' If a max rows have been specified then only return that many rows. For most queries this should not be necessary, it should only be obvious problem queries such as Job_Cost
            table.BeginLoadData()
            ' Fill loads every row. The MaxRows limit is applied afterwards, in memory.
            adp.Fill(table)
            table.EndLoadData()

            Dim rowCount = table.Rows.Count

            ' With MaxRows 500 and 800 rows returned, the first 500 are kept and IsMaxRows is set.
            ' If MaxRows is Nothing the test is Nothing and no limit applies.
            If rowCount > item.MaxRows Then
              item.IsMaxRows = True
              table = (From row In table.AsEnumerable()
                       Take item.MaxRows.Value).CopyToDataTable
            End If

            item.MasterData = table

            'end of database access
            CacheItemList.Add(item)
            ' The item is cached only after a successful fill. On an exception it is finalised but
            ' never added.
            item.Finalise(errmsg, calledTicks)

          Catch sx As SqlClient.SqlException

            item.Finalise(errmsg, calledTicks, , , sx)

          Catch ex As Exception

            item.Finalise(errmsg, calledTicks, , ex)

          Finally

            If conn IsNot Nothing Then
              conn.CloseConn()
            End If

            conn.Dispose()

            adp.Dispose()

          End Try

          ' A failed fetch is returned unfiltered, without the max-rows handler.
          If Not item.Success Then
            Return item
          End If

        End If

        ' This also runs for cache hits, so every request served from a truncated item raises the
        ' handler.
        If item.IsMaxRows Then
          Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(item)
        End If

        ' Only CostTypeID is filtered here. ClientID and JobID were already matched exactly.
        Return item.ApplyLinq(CostTypeID)

      Finally
        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function

  End Class

  Public Class CacheExpiry


    Public Sub New()

    End Sub

  End Class

  Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem


    ''' <summary>
    ''' The SqlParameters used to request data to be returned into the data list.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of System.data.SqlClient.SqlParameter)
      Get
        Dim olist As New List(Of System.data.SqlClient.SqlParameter)
        olist.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
        olist.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("CostTypeID", SqlDbType.Int, ParameterDirection.Input, CostTypeID))
        olist.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
        Return olist
      End Get
    End Property

    ''' <summary>
    ''' The list of Parameters used to cache data in the form of a list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of System.Data.SqlClient.SqlParameter)
      Get
        Dim olist As New List(Of System.data.SqlClient.SqlParameter)
        olist.AddRange(SQLParameters)
        Return olist
      End Get
    End Property


    Public Property ClientID As Nullable(Of Integer)
    Public Property CostTypeID As Nullable(Of Integer)
    Public Property JobID As Nullable(Of Integer)

    'New item constructor, used for caching data from the database.
    Public Sub New()
      MyBase.New()

    End Sub

    'New parameters constructor, used to trigger the actual data request.
    Public Sub New(ClientID As Nullable(Of Integer), CostTypeID As Nullable(Of Integer), JobID As Nullable(Of Integer))
      MyBase.New()

      Me.ClientID = ClientID
      Me.CostTypeID = CostTypeID
      Me.JobID = JobID

    End Sub

    ''' <summary>
    ''' Returns a new item holding only rows of the given CostTypeID, or all rows when it is
    ''' Nothing. The cached MasterData is not changed.
    ''' </summary>
    Public Function ApplyLinq(CostTypeID As Nullable(Of Integer)) As CacheItem

      'IMPORTANT. Never apply linq directly to the MasterData in case it is being maniplated by any other processes. Linq should always be performed on a copy.

      Dim olist = New CacheItem(ClientID, Me.CostTypeID, JobID)
      ' This overwrites the cached CostTypeID, so the filter uses the requested value.
      olist.CostTypeID = CostTypeID
      olist.CacheItemID = Me.CacheItemID
      olist.CacheExpiryMins = Me.CacheExpiryMins
      olist.ExpiryDateTime = Me.ExpiryDateTime
      olist.ProcName = Me.ProcName
      olist.RootName = Me.RootName

      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim filtered As IEnumerable(Of DataRow)
        Try

          ' A row with a null COSTTYPEID is dropped whenever a CostTypeID is given.
          filtered = From row In MasterData.AsEnumerable()
                      Where
                         (Not olist.CostTypeID.HasValue OrElse (olist.CostTypeID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.COSTTYPEID) = olist.CostTypeID))
                      Select row

        Catch ex As Exception
          Throw New Exception("Linq filtering exception for Job_Cost", ex)
        End Try
        ' CopyToDataTable throws on no rows, so an empty result keeps the columns through Clone.
        If filtered IsNot Nothing AndAlso filtered.Count > 0 Then
          olist.MasterData = filtered.CopyToDataTable
        Else
          olist.MasterData = MasterData.Clone
        End If

      Else
        olist.MasterData = MasterData.Copy

      End If

      Return olist

    End Function


  End Class

End Namespace
