' Holds the parameters and rows of one cached usp_System_GetEventStatus result and turns those
' parameters into SQL parameters for the query. ApplyLinq takes a cached item whose rows may cover
' more than was asked for and builds a new item with the requested parameters, the same cache
' metadata and only the matching rows.
Imports ZALRONOR.Common.DAL.Constants.Enums

Namespace Silos.EventStatus
  Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property EventStatusID As Integer?
    Public Property IsNotAllPending As Boolean

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim params As New List(Of SqlClient.SqlParameter)
        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("EventStatusID", SqlDbType.Int, ParameterDirection.Input, EventStatusID))
        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNotAllPending", SqlDbType.Bit, ParameterDirection.Input, IsNotAllPending))
        Return params
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim params As New List(Of SqlClient.SqlParameter)
        params.AddRange(SQLParameters)
        Return params
      End Get
    End Property

    Public Sub New()
      ' Default constructor
    End Sub

    Public Sub New(EventStatusID As Integer?, IsNotAllPending As Boolean)
      Me.EventStatusID = EventStatusID
      Me.IsNotAllPending = IsNotAllPending
    End Sub

    Public Function ApplyLinq(EventStatusID As Integer?, IsNotAllPending As Boolean) As CacheItem
      ' The initializer overwrites the constructor arguments, so the result carries the requested
      ' parameters rather than the cached item's.
      Dim fullResults As New CacheItem(Me.EventStatusID, Me.IsNotAllPending) With
        {
          .EventStatusID = EventStatusID,
          .IsNotAllPending = IsNotAllPending,
          .CacheItemID = CacheItemID,
          .CacheExpiryMins = CacheExpiryMins,
          .ExpiryDateTime = ExpiryDateTime,
          .ProcName = ProcName,
          .RootName = RootName
        }

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        Dim filteredResults As IEnumerable(Of DataRow)

        Try
          ' A missing EventStatusID or a False IsNotAllPending applies no restriction; for
          ' example, ID 3 with False keeps every row whose EVENTSTATUSID is 3.
          filteredResults = From row In MasterData
                            Where (Not fullResults.EventStatusID.HasValue OrElse (fullResults.EventStatusID.HasValue AndAlso row.Field(Of Integer?)(Fields.EVENTSTATUSID) = fullResults.EventStatusID)) AndAlso
                                  (Not fullResults.IsNotAllPending OrElse (fullResults.IsNotAllPending AndAlso row.Field(Of Boolean)(Fields.ISNOTALLPENDING)))
                            Select row

        Catch ex As Exception
          Throw New Exception("Linq filtering exception for EventStatus", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone gives a
        ' table with the same columns and no rows.
        If filteredResults IsNot Nothing AndAlso filteredResults.Count > 0 Then
          fullResults.MasterData = filteredResults.CopyToDataTable
        Else
          fullResults.MasterData = MasterData.Clone
        End If
      Else
        fullResults.MasterData = MasterData.Copy
      End If

      Return fullResults

    End Function

  End Class
End Namespace
