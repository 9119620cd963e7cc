' Carries the four-part key for one DBScheduleJob query, plus its data and tracking fields through
' the inherited Framework.CacheItem members. SQLParameters turns the key into stored-procedure
' inputs. ApplyLinq takes a cached master set and produces a separate item holding only the rows
' that match a requested key.
Namespace Silos.DBScheduleJob

Public Class CacheItem
   Inherits Framework.CacheItem


#Region "Construction"

	Public Sub New()

	End Sub

	''' <summary>
	''' API.Get uses this to build the lookup key before any cache search.
	''' </summary>
	Public Sub New(
			HasEventLog As Boolean,
			JobDefID As Integer?,
			JobID As Integer?,
			SchedulerID As Integer?)

		Me.HasEventLog = HasEventLog
		Me.JobDefID = JobDefID
		Me.JobID = JobID
		Me.SchedulerID = SchedulerID

	End Sub

#End Region

#Region "Properties"

	Property HasEventLog As Boolean
	Property JobDefID As Integer?
	Property JobID As Integer?
	Property SchedulerID As Integer?

#End Region

#Region "Db Methods"

	''' <summary>
	''' Names and types must match the procedure's parameters; each read builds a new list by
	''' calling CreateParameter.
	''' </summary>
	Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
		Get
			Dim Parameters As New List(Of SqlClient.SqlParameter)
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("HasEventLog", SqlDbType.Bit, ParameterDirection.Input, HasEventLog))
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("JobDefID", SqlDbType.Int, ParameterDirection.Input, JobDefID))
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("SchedulerID", SqlDbType.Int, ParameterDirection.Input, SchedulerID))
			Return Parameters
		End Get
	End Property

	Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
		Get
			Dim Parameters As New List(Of SqlClient.SqlParameter)
			Parameters.AddRange(Me.SQLParameters)
			Return Parameters
		End Get
	End Property

#End Region

#Region "Linq Methods"

	''' <summary>
	''' The arguments become the returned item's key; this item's MasterData is only read, and the
	''' tables handed back are copies, clones or new tables.
	''' </summary>
	Public Function ApplyLinq(
			HasEventLog As Boolean,
			JobDefID As Integer?,
			JobID As Integer?,
			SchedulerID As Integer?) As CacheItem

		Dim resultCache As New CacheItem(
			 Me.HasEventLog,
			 Me.JobDefID,
			 Me.JobID,
			 Me.SchedulerID)

		' set the key
		resultCache.HasEventLog = HasEventLog
		resultCache.JobDefID = JobDefID
		resultCache.JobID = JobID
		resultCache.SchedulerID = SchedulerID

		' set the tracking fields so that we can trace back to the master cached item if needed.
		resultCache.CacheItemID = Me.CacheItemID
		resultCache.CacheExpiryMins = Me.CacheExpiryMins
		resultCache.ExpiryDateTime = Me.ExpiryDateTime
		resultCache.ProcName = Me.ProcName
		resultCache.RootName = Me.RootName

		' Now apply the linq to get the appropriate subset of the data
		If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
			Dim result As IEnumerable(Of DataRow)

			Try
				' HasEventLog False keeps all rows, and True keeps rows whose HASEVENTLOG is true.
				' Each null ID keeps all rows; otherwise only equal rows are kept, and a DBNull
				' column never matches. The query is deferred and runs at the Count and
				' CopyToDataTable calls below.
				result =
			  From row In Me.MasterData
			  Where
				 (Not HasEventLog OrElse HasEventLog AndAlso row.Field(Of Boolean)(Fields.HASEVENTLOG)) AndAlso
				 If(JobDefID IsNot Nothing, If(JobDefID Is Nothing, False, row.Field(Of Integer?)(Fields.JOBDEFID) = JobDefID), True) AndAlso
				 If(JobID IsNot Nothing, If(JobID Is Nothing, False, row.Field(Of Integer?)(Fields.JOBID) = JobID), True) AndAlso
				 If(SchedulerID IsNot Nothing, If(SchedulerID Is Nothing, False, row.Field(Of Integer?)(Fields.SCHEDULERID) = SchedulerID), True) AndAlso
				 True
			  Select row
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for DBScheduleJob", ex)
			End Try

			' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone returns
			' the same columns with no rows.
			If result IsNot Nothing AndAlso result.Count > 0 Then
				resultCache.MasterData = result.CopyToDataTable
			Else
				resultCache.MasterData = Me.MasterData.Clone
			End If

		Else
			resultCache.MasterData = Me.MasterData.Copy
		End If

		Return resultCache

	End Function

#End Region

End Class

End Namespace
