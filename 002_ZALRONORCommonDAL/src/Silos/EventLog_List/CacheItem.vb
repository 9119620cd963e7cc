' Holds one event-log list request: its seven search criteria, the SqlParameter list sent to the
' procedure, and, through the base CacheItem, the returned rows and cache details. API.Get caches
' one such item per procedure call. Callers receive the result of ApplyLinq, a new item that
' carries the caller's four filter values and a separate DataTable with only the matching rows.
Imports System.Collections.Concurrent

Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.EventLog_List

Public Class CacheItem
    Inherits DAL.Framework.CacheItem   ' Base class

#Region "Input Parameters"

    Public Sub New()

        MyBase.New

    End Sub
    Public Sub New(ByVal DBSearchText As String, ByVal EventDate As Date?, ByVal FilterEventStatusID As Integer?, ByVal IsScheduled As Boolean, ByVal JobID As Integer?, ByVal ScheduleID As Integer?, ByVal SchedulerID As Integer?)

        MyBase.New

        Me.DBSearchText = DBSearchText
        Me.EventDate = EventDate
        Me.FilterEventStatusID = FilterEventStatusID
        Me.IsScheduled = IsScheduled
        Me.JobID = JobID
        Me.ScheduleID = ScheduleID
        Me.SchedulerID = SchedulerID

    End Sub

    Public Property DBSearchText As String
    Public Property EventDate As Date?
    Public Property FilterEventStatusID As Integer?
    Public Property IsScheduled As Boolean
    Public Property JobID As Integer?
    Public Property ScheduleID As Integer?
    Public Property SchedulerID As Integer?

    ''' <summary>
    ''' Built anew on each read, always holding seven input parameters; null criteria are passed to
    ''' ParameterHelper as they are.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim res As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)()

            res.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
            res.Add(ParameterHelper.CreateParameter("EventDate", SqlDbType.Date, ParameterDirection.Input, EventDate))
            res.Add(ParameterHelper.CreateParameter("FilterEventStatusID", SqlDbType.Int, ParameterDirection.Input, FilterEventStatusID))
            res.Add(ParameterHelper.CreateParameter("IsScheduled", SqlDbType.Bit, ParameterDirection.Input, IsScheduled))
            res.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
            res.Add(ParameterHelper.CreateParameter("ScheduleID", SqlDbType.Int, ParameterDirection.Input, ScheduleID))
            res.Add(ParameterHelper.CreateParameter("SchedulerID", SqlDbType.Int, ParameterDirection.Input, SchedulerID))

            Return res
        End Get
    End Property

#End Region

#Region "Apply Linq"

    ''' <summary>
    ''' Returns a fresh copy of SQLParameters, so it always holds seven entries.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim res As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)()

            res.AddRange(SQLParameters)

            Return res
        End Get
    End Property

    ''' <summary>
    ''' Builds a new item from this one's search text, date and status, swaps in the caller's four
    ''' filter values, and copies the ID, expiry and procedure names. Every branch below gives res
    ''' its own DataTable, so the cached MasterData is left untouched.
    ''' </summary>
    Public Function ApplyLinq(ByVal IsScheduled As Boolean, ByVal JobID As Integer?, ByVal ScheduleID As Integer?, ByVal SchedulerID As Integer?) As CacheItem

        Dim res As CacheItem = New CacheItem(DBSearchText, EventDate, FilterEventStatusID, Me.IsScheduled, Me.JobID, Me.ScheduleID, Me.SchedulerID)

        res.IsScheduled = IsScheduled
        res.JobID = JobID
        res.ScheduleID = ScheduleID
        res.SchedulerID = SchedulerID
        res.CacheItemID = CacheItemID
        res.CacheExpiryMins = CacheExpiryMins
        res.ExpiryDateTime = ExpiryDateTime
        res.ProcName = ProcName
        res.RootName = RootName

        ' LinqParameters always holds seven entries, so this branch does the filtering.
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim filteredData As IEnumerable(Of DataRow)

            Try
                ' A row passes when every filter that is set matches; IsScheduled False and
                ' Nothing IDs add no condition. Example: IsScheduled True with JobID 5 keeps rows
                ' whose ISSCHEDULED is true and JOBID is 5. Where is deferred, so the predicate
                ' actually runs when Count and CopyToDataTable enumerate below.
                filteredData = MasterData.AsEnumerable.Where(Function(row) If(res.IsScheduled, res.IsScheduled AndAlso row.Field(Of Boolean)(Fields.ISSCHEDULED), True) AndAlso If(res.JobID IsNot Nothing, If(res.JobID Is Nothing, False, row.Field(Of Integer?)(Fields.JOBID) = res.JobID), True) AndAlso If(res.ScheduleID IsNot Nothing, If(res.ScheduleID Is Nothing, False, row.Field(Of Integer?)(Fields.SCHEDULEID) = res.ScheduleID), True) AndAlso If(res.SchedulerID IsNot Nothing, If(res.SchedulerID Is Nothing, False, row.Field(Of Integer?)(Fields.SCHEDULERID) = res.SchedulerID), True)).Select(Function(row) row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for EventLog_List", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so an empty result uses Clone instead,
            ' which copies the columns without rows.
            If filteredData IsNot Nothing AndAlso filteredData.Count > 0 Then
                res.MasterData = filteredData.CopyToDataTable
            Else
                res.MasterData = MasterData.Clone   ' Create empty DataTable based on structure
            End If
        Else
            res.MasterData = MasterData.Copy
        End If

        Return res

    End Function

#End Region

End Class

End Namespace
