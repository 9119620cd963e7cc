' Carries the six filters of a job cost summary request and turns them into stored-procedure
' parameters, while the base class holds the fetched table and cache metadata. SQLParameters and
' LinqParameters build new lists on every read, always four dates followed by two integers.
' ApplyLinq is the read path: it copies the cache identity onto a new item and fills that item
' with a filtered copy of MasterData. Callers therefore get their own table, and the cached
' MasterData is only read. MasterData must be set before ApplyLinq is called.
Namespace Silos.Job_CostSummary

  Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem


    ''' <summary>
    ''' The SqlParameters used to request data to be returned into the data list.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of System.data.SqlClient.SqlParameter)
      Get
        Dim olist As New List(Of System.data.SqlClient.SqlParameter)
        ' SqlDbType.Date carries no time of day, so the procedure sees only the calendar day of
        ' each DateTime.
        olist.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("JobCompletionDateFrom", SqlDbType.Date, ParameterDirection.Input, JobCompletionDateFrom))
        olist.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("JobCompletionDateTo", SqlDbType.Date, ParameterDirection.Input, JobCompletionDateTo))
        olist.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("JobStartDateFrom", SqlDbType.Date, ParameterDirection.Input, JobStartDateFrom))
        olist.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("JobStartDateTo", SqlDbType.Date, ParameterDirection.Input, JobStartDateTo))
        olist.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
        olist.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("JobStatusID", SqlDbType.Int, ParameterDirection.Input, JobStatusID))
        Return olist
      End Get
    End Property

    ''' <summary>
    ''' The list of Parameters used to cache data in the form of a list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of System.Data.SqlClient.SqlParameter)
      Get
        ' This is a fresh copy of the same six SQL parameters, so it always has six entries and
        ' ApplyLinq always takes the filtering branch.
        Dim olist As New List(Of System.data.SqlClient.SqlParameter)
        olist.AddRange(SQLParameters)
        Return olist
      End Get
    End Property



    ''' <summary>
    ''' Nothing means the filter was not given; ApplyLinq treats a Nothing ClientID as keeping every
    ''' row.
    ''' </summary>
    Public Property JobCompletionDateFrom As Nullable(Of DateTime)
    Public Property JobCompletionDateTo As Nullable(Of DateTime)
    Public Property JobStartDateFrom As Nullable(Of DateTime)
    Public Property JobStartDateTo As Nullable(Of DateTime)
    Public Property ClientID As Nullable(Of Integer)
    Public Property JobStatusID As Nullable(Of Integer)

    'New item constructor, used for caching data from the database.
    Public Sub New()
      MyBase.New()

    End Sub

    'New parameters constructor, used to trigger the actual data request.
    Public Sub New(JobCompletionDateFrom As Nullable(Of DateTime), JobCompletionDateTo As Nullable(Of DateTime), JobStartDateFrom As Nullable(Of DateTime), JobStartDateTo As Nullable(Of DateTime), ClientID As Nullable(Of Integer), JobStatusID As Nullable(Of Integer))
      MyBase.New()

      Me.JobCompletionDateFrom = JobCompletionDateFrom
      Me.JobCompletionDateTo = JobCompletionDateTo
      Me.JobStartDateFrom = JobStartDateFrom
      Me.JobStartDateTo = JobStartDateTo
      Me.ClientID = ClientID
      Me.JobStatusID = JobStatusID

    End Sub

    ''' <summary>
    ''' The argument may differ from the cached item's own ClientID. For example, an item cached
    ''' with ClientID Nothing holds every client, and ApplyLinq(7) returns only rows whose CLIENTID
    ''' is 7.
    ''' </summary>
    Public Function ApplyLinq(ClientID As Nullable(Of Integer)) As CacheItem

      'IMPORTANT. Never apply linq directly to the MasterData in case it is being maniplated by any other processes. Linq should always be performed on a copy.

      Dim olist = New CacheItem(JobCompletionDateFrom, JobCompletionDateTo, JobStartDateFrom, JobStartDateTo, Me.ClientID, JobStatusID)
      ' The argument, not Me.ClientID, ends up on the copy and drives the row filter below.
      olist.ClientID = ClientID
      ' Only these five base values are carried over, so the result reports the same cache entry
      ' and expiry; other base state keeps its defaults.
      olist.CacheItemID = Me.CacheItemID
      olist.CacheExpiryMins = Me.CacheExpiryMins
      olist.ExpiryDateTime = Me.ExpiryDateTime
      olist.ProcName = Me.ProcName
      olist.RootName = Me.RootName

      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim filtered As IEnumerable(Of DataRow)
        Try

          ' The query is deferred and runs at Count and CopyToDataTable below. A row whose
          ' CLIENTID is DBNull gives Nothing, the comparison yields Nothing, and Where drops that
          ' row.
          filtered = From row In MasterData.AsEnumerable()
                      Where
                         (Not olist.ClientID.HasValue OrElse (olist.ClientID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.CLIENTID) = olist.ClientID))
                      Select row

        Catch ex As Exception
          Throw New Exception("Linq filtering exception for Job_CostSummary", ex)
        End Try
        ' CopyToDataTable throws on an empty sequence, so when no row matches, Clone returns an
        ' empty table that keeps the original columns.
        If filtered IsNot Nothing AndAlso filtered.Count > 0 Then
          olist.MasterData = filtered.CopyToDataTable
        Else
          olist.MasterData = MasterData.Clone
        End If

      Else
        ' Copy duplicates both schema and rows, so the caller never holds the cached table itself.
        olist.MasterData = MasterData.Copy

      End If

      Return olist

    End Function


  End Class

End Namespace
