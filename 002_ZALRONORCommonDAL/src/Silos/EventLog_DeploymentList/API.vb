' Reads a list of rows for an optional SchedulerID through a small in-memory cache. Get first
' drops expired items, then reuses the first cached item whose SchedulerID matches. On a miss it
' runs the stored procedure, caps the rows at the configured maximum and stores the filled item in
' CacheItemList. CacheItem carries the SchedulerID key and builds the procedure's parameters from
' it. Other silos empty CacheItemList through RENNONOR.DataLayer.EventLog_DeploymentList after
' they change data.
Imports ZALRONOR.Common.DAL.Constants
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Data
Imports System.Collections.Generic
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports System.Runtime.CompilerServices
Imports System.Linq

Namespace Silos.EventLog_DeploymentList

Public Class API

#Region "Fields"

    Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Constructors"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Filled only by Get and emptied by the CacheExpiry classes of other silos.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "EventLog_DeploymentList"

    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

    Public Function [Get](
                Optional SchedulerID As Int32? = Nothing) As CacheItem

        ' Starts as an empty item for the requested key; if no cached match replaces it, its
        ' MasterData stays Nothing and the query runs.
        Dim ci As CacheItem = New CacheItem(SchedulerID)

        Dim procName As String
        procName = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            ' The count is read once, and a default BlockingCollection is first-in first-out, so
            ' each item is taken once and only unexpired ones are put back; for example, three
            ' items with one expired leaves two.
            For n = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next

            ' When several items match, the one with the latest expiry is chosen.
            For Each item As CacheItem In CacheItemList.OrderByDescending(
                    Function(i) i.ExpiryDateTime
                )

                ' Both branches take the first item whose SchedulerID passes ExactMatch, so a
                ' truncated item is reused just like a complete one.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.SchedulerID, SchedulerID) Then ci = item : Exit For
                Else
                    If Not GeneralHelpers.ExactMatch(item.SchedulerID, SchedulerID) Then Continue For

                    ci = item : Exit For

                End If
            Next

            If ci.MasterData Is Nothing Then

                ' The tick count becomes the id that CacheExists looks up.
                ci.CacheItemID = DateTime.Now.Ticks
                ci.ProcName = "usp_System_GetEventLog_DeploymentList"
                ci.RootName = "EventLog_DeploymentList"
                ci.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetEventLog_DeploymentList)
                ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetEventLog_DeploymentList)
                ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetEventLog_DeploymentList)


                Dim conn As Framework.Connection = New Framework.Connection
                Dim cmd As SqlCommand
                Dim sda As New SqlDataAdapter
                Dim dt As New DataTable

                Dim noTicks As Int64 = DateTime.Now.Ticks

                ' Transfer contents of cache item parameter list to proc parameter list
                ci.Parameters = ci.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    conn.OpenConn(_appDbCredentials.Server,
                                        _appDbCredentials.Database,
                                        _appDbCredentials.UserName,
                                        _appDbCredentials.Password)
                    cmd = New SqlCommand
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = ci.QueryTimeout
                    cmd.CommandText = ci.ProcName
                    ' SQLParameters creates new parameter objects on each read, so the command
                    ' does not share instances with ci.Parameters.
                    cmd.Parameters.AddRange(ci.SQLParameters.ToArray())
                    sda.SelectCommand = cmd

                    dt.BeginLoadData()

                    sda.Fill(dt)

                    dt.EndLoadData()

                    ' With MaxRows 500 and 750 rows, IsMaxRows becomes True and the first 500 rows
                    ' are kept; if MaxRows is Nothing the comparison is not True and nothing is
                    ' cut.
                    If dt.Rows.Count > ci.MaxRows Then
                        ci.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(ci.MaxRows.Value).CopyToDataTable
                    End If

                    ci.MasterData = dt

                    ' Reached only when the fill succeeded, so failed reads are never cached.
                    CacheItemList.Add(ci)

                    ci.Finalise(procName, noTicks, Nothing, Nothing, Nothing)

                Catch sqlException As SqlException
                    ci.Finalise(procName, noTicks, Nothing, Nothing, sqlException)

                Catch generalException As Exception
                    ci.Finalise(procName, noTicks, Nothing, generalException, Nothing)

                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    sda.Dispose()

                End Try

                ' A failed read returns here, without the max-rows callback.
                If Not ci.Success Then
                    Return ci
                End If

            End If

            ' Also raised for a truncated item served from the cache.
            If ci.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ci)

            Return ci

        Finally
            ' The indicator is shown only on a cache miss but hidden on every call.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class

Public Class CacheExpiry

End Class

''' <summary>
''' Cache entry keyed by SchedulerID, which Get compares and from which the procedure's parameters
''' are built.
''' </summary>
Public Class CacheItem : Inherits Framework.CacheItem

    Public Property SchedulerID As Int32?

    ''' <summary>
    ''' Builds a new one-item list on each read.
    ''' </summary>
    Public ReadOnly Property SQLParameters As Generic.List(Of SqlParameter)
        Get
            Dim retVal As List(Of SqlParameter) = New List(Of SqlParameter)

            retVal.Add(ParameterHelper.CreateParameter("SchedulerID", SqlDbType.Int, ParameterDirection.Input, SchedulerID))

            Return retVal
        End Get
    End Property

    ''' <summary>
    ''' Holds the same parameters as SQLParameters, in a separate new list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As Generic.List(Of SqlParameter)
        Get
            Dim retVal As List(Of SqlParameter) = New List(Of SqlParameter)

            retVal.AddRange(SQLParameters)

            Return retVal
        End Get
    End Property

    ''' <summary>
    ''' Leaves SchedulerID as Nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(SchedulerID As Int32?)
        Me.SchedulerID = SchedulerID
    End Sub

End Class

End Namespace
