' Serves the DBUser_IsNotTwoFactorSent data set from an in-memory cache, and loads it from a
' stored procedure when no unexpired entry exists. Get first drops expired entries from
' CacheItemList and then takes the entry with the latest expiry. On a miss it fills a new
' CacheItem from the database, caps its rows, and caches it only when the load succeeded.
' CacheExists looks up entries by the tick-based CacheItemID given at load time.
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.DBUser_IsNotTwoFactorSent
	Public Class API
		
		Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

		''' <summary>
		''' Used to break down what constitutes a cache hit/miss
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "DBUser_IsNotTwoFactorSent"

		''' <summary>
		''' This returns True only for exactly one match, so duplicate ids read as absent.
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
		Public Function [Get]() As CacheItem
			Dim item As New CacheItem
			
				Dim dataDictionary As String = Nothing

			ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
			Try
				' The count is fixed when the loop starts, so each existing item is taken once and
				' re-added only if it has not expired. For example, 3 items with 1 expired leave
				' 2. BlockingCollection defaults to a FIFO queue, so re-added items go to the back
				' and are not taken again.
				For n = 1 To Me.CacheItemList.Count
					Dim cachedItem As CacheItem = Nothing
					If Me.CacheItemList.TryTake(cachedItem) AndAlso cachedItem.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(cachedItem)
				Next

				' This picks the item with the latest expiry. If the list is empty, item stays the
				' fresh CacheItem with no MasterData, which counts as a miss.
				For Each cachedItem In From cachedItems In Me.CacheItemList Order By cachedItems.ExpiryDateTime Descending
					item = cachedItem
					Exit For
				Next

                If item.MasterData Is Nothing Then
                    ' The current tick count becomes the id that CacheExists and later lookups
                    ' match on.
                    item.CacheItemID = DateTime.Now.Ticks
                    item.ProcName = "usp_Permissions_GetDBUser_IsNotTwoFactorSent"
                    item.RootName = "DBUser_IsNotTwoFactorSent"
                    item.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                    item.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_IsNotTwoFactorSent)
                    item.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_IsNotTwoFactorSent)
                    item.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_IsNotTwoFactorSent)

                    Using DBConn As New Connection
                        Dim SQLCmd As SqlClient.SqlCommand, DBAdapter As New SqlClient.SqlDataAdapter, DBTable As New DataTable, startTicks As Long = DateTime.Now.Ticks

                        item.Parameters = item.SQLParameters

                        Try
                            ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                            DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                            SQLCmd = New SqlClient.SqlCommand With {
                            .Connection = DBConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = item.QueryTimeout,
                            .CommandText = item.ProcName
						}
                            SQLCmd.Parameters.AddRange(item.SQLParameters.ToArray)
                            DBAdapter.SelectCommand = SQLCmd
                            DBTable.BeginLoadData()

                            DBAdapter.Fill(DBTable)

                            DBTable.EndLoadData()

                            Dim totalRows As Integer = DBTable.Rows.Count

                            ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows
                            ' becomes True and only the first 500 rows are kept. With MaxRows 0
                            ' and rows present, CopyToDataTable throws on the empty sequence, and
                            ' the Catch below records that failure.
                            If totalRows > item.MaxRows Then
                                item.IsMaxRows = True
                                DBTable = DBTable.AsEnumerable.Take(item.MaxRows).CopyToDataTable()
                            End If

                            item.MasterData = DBTable

                            ' This is reached only after a successful fill, so failed loads are
                            ' never cached.
                            Me.CacheItemList.Add(item)

                            item.Finalise(dataDictionary, startTicks)
                        Catch sqlEx As SqlClient.SqlException
                            item.Finalise(dataDictionary, startTicks, sqlException:=sqlEx)
                        Catch ex As Exception
                            item.Finalise(dataDictionary, startTicks, exception:=ex)
                        Finally
                            DBConn.CloseConn()
                                DBConn.Dispose()
                            DBAdapter.Dispose()

                        End Try
                    End Using
                    ' A failed load returns here, before the max-rows handler runs.
                    If item.Success = False
                        Return item
                    End If
                End If

                ' This runs for cached and freshly loaded items alike, so a truncated cached
                ' result raises the handler on each Get.
                If item.IsMaxRows Then
                    ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(item)
                End If
                Return item
            Finally

                ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function
	
	End Class
End Namespace
