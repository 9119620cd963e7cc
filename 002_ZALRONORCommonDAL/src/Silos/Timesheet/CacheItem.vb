Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Timesheet
    ''' <summary>
    ''' One cached result of usp_GetTimesheet, keyed by the date range and filters it was loaded with.
    ''' </summary>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property ClientID As Integer?
        Public Property DateFrom As Date?
        Public Property DateTo As Date?
        Public Property ItemTypeID As Integer?
        Public Property JobID As Integer?
        Public Property TeamMemberUID As Integer?

        ''' <summary>
        ''' Built fresh on each read, since one SqlParameter cannot belong to two commands. The
        ''' order is the procedure's: the date range, then the filters.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom))
            parameters.Add(ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo))
            parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            parameters.Add(ParameterHelper.CreateParameter("ItemTypeID", SqlDbType.Int, ParameterDirection.Input, ItemTypeID))
            parameters.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
            parameters.Add(ParameterHelper.CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, TeamMemberUID))
                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(DateFrom As Date?, DateTo As Date?, ClientID As Integer?, ItemTypeID As Integer?, JobID As Integer?, TeamMemberUID As Integer?)
            Me.ClientID = ClientID
            Me.DateFrom = DateFrom
            Me.DateTo = DateTo
            Me.ItemTypeID = ItemTypeID
            Me.JobID = JobID
            Me.TeamMemberUID = TeamMemberUID
        End Sub

        ''' <summary>
        ''' A new item holding the cached rows that match the given filters; a Nothing filter keeps
        ''' every row. The cached MasterData itself is left unchanged.
        ''' </summary>
        Public Function ApplyLinq(ClientID As Integer?, ItemTypeID As Integer?, JobID As Integer?, TeamMemberUID As Integer?) As CacheItem
            Dim result As New CacheItem()
            result.DateFrom = Me.DateFrom
            result.DateTo = Me.DateTo
            result.ClientID = ClientID
            result.ItemTypeID = ItemTypeID
            result.JobID = JobID
            result.TeamMemberUID = TeamMemberUID
            result.CacheItemID = CacheItemID
            result.CacheExpiryMins = CacheExpiryMins
            result.ExpiryDateTime = ExpiryDateTime
            result.ProcName = ProcName
            result.RootName = RootName

            Dim rows As IEnumerable(Of DataRow)
            Try
                rows = From row In MasterData
                       Where (result.ClientID Is Nothing OrElse row.Field(Of Integer?)(Fields.CLIENTID) = result.ClientID) _
                                AndAlso (result.ItemTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.ITEMTYPEID) = result.ItemTypeID) _
                                AndAlso (result.JobID Is Nothing OrElse row.Field(Of Integer?)(Fields.JOBID) = result.JobID) _
                                AndAlso (result.TeamMemberUID Is Nothing OrElse row.Field(Of Integer?)(Fields.TEAMMEMBERUID) = result.TeamMemberUID)
                       Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Timesheet", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so no match gives a rowless Clone.
            If rows.Any() Then
                result.MasterData = rows.CopyToDataTable()
            Else
                result.MasterData = MasterData.Clone()
            End If
            Return result
        End Function

    End Class
End Namespace
