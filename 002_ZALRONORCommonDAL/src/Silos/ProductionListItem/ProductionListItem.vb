Imports System.Data.SqlClient

Namespace Silos.ProductionListItem

  ''' <summary>
  ''' Holds four filter values for a production-list-item query and its cached result table, which
  ''' it can send to the database as parameters or apply in memory to a table it already holds.
  ''' </summary>
  Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Only sent to the database; ApplyLinq carries it into the new item but never filters rows by
    ''' it.
    ''' </summary>
    Public Property DBSearchText As String
    Public Property JobID As Integer?
    Public Property ProductionListID As Integer?
    Public Property ProductTypeID As Integer?
    ''' <summary>
    ''' A new list is built on each read, so changes to it never alter this item.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        ' Each parameter is named after its property and holds its current value, so a filter left
        ' as Nothing is still passed to CreateParameter rather than skipped.
        parameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
        parameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
        parameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProductionListID", SqlDbType.Int, ParameterDirection.Input, ProductionListID))
        parameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
        Return parameters
      End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        ' Built from a fresh SQLParameters call, so it holds the same four parameters in the same
        ' order.
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Sets all four filter values; the cache metadata and MasterData stay at their defaults until
    ''' set separately.
    ''' </summary>
    Public Sub New(ByVal DBSearchText As String, ByVal JobID As Integer?, ByVal ProductionListID As Integer?, ByVal ProductTypeID As Integer?)
      Me.DBSearchText = DBSearchText
      Me.JobID = JobID
      Me.ProductionListID = ProductionListID
      Me.ProductTypeID = ProductTypeID
    End Sub
    ''' <summary>
    ''' Returns a new item with these filter values and the same cache metadata. This item and its
    ''' MasterData stay unchanged.
    ''' </summary>
    Public Function ApplyLinq(ByVal JobID As Integer?, ByVal ProductionListID As Integer?, ByVal ProductTypeID As Integer?) As CacheItem

      ' The constructor copies all four of this item's values, then the next three lines replace
      ' the IDs with the arguments, so only DBSearchText really comes from this item.
      Dim filteredItem As New CacheItem(Me.DBSearchText, Me.JobID, Me.ProductionListID, Me.ProductTypeID)
      filteredItem.JobID = JobID
      filteredItem.ProductionListID = ProductionListID
      filteredItem.ProductTypeID = ProductTypeID
      ' Copying the cache identity, expiry, procedure and root name lets the filtered item stand
      ' in for this one in the cache.
      filteredItem.CacheItemID = Me.CacheItemID
      filteredItem.CacheExpiryMins = Me.CacheExpiryMins
      filteredItem.ExpiryDateTime = Me.ExpiryDateTime
      filteredItem.ProcName = Me.ProcName
      filteredItem.RootName = Me.RootName

      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim linqResults As IEnumerable(Of DataRow)
        ' For example, JobID 5 with the other two IDs Nothing keeps only rows whose JOBID is 5; a
        ' row whose JOBID is DBNull gives a Nothing comparison, which Where treats as false, so
        ' that row is dropped.
        Try
          ' A filter value of Nothing places no restriction on its column.
          linqResults = From row In Me.MasterData.AsEnumerable
                        Where If(filteredItem.JobID Is Nothing, True, filteredItem.JobID.HasValue AndAlso row.Field(Of Integer?)(Fields.JOBID) = filteredItem.JobID) AndAlso
                              If(filteredItem.ProductionListID Is Nothing, True, filteredItem.ProductionListID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTIONLISTID) = filteredItem.ProductionListID) AndAlso
                              If(filteredItem.ProductTypeID Is Nothing, True, filteredItem.ProductTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = filteredItem.ProductTypeID)
                        Select row
        Catch ex As Exception
          ' The original exception is kept as the inner exception, so its cause and stack trace
          ' survive.
          Throw New Exception("Linq filtering exception for ProductionListItem", ex)
        End Try
        ' CopyToDataTable throws on an empty sequence, so a result with no matching rows goes to
        ' Clone.
        If linqResults IsNot Nothing AndAlso linqResults.Count > 0 Then
          ' The rows go into a new table with MasterData's columns, so editing the filtered table
          ' leaves this item's table unchanged.
          filteredItem.MasterData = linqResults.CopyToDataTable
        Else
          ' Same columns and no rows, so callers get a table rather than Nothing.
          filteredItem.MasterData = Me.MasterData.Clone
        End If
      Else
        ' Copy duplicates both the columns and the rows, so the two items never share a table.
        filteredItem.MasterData = Me.MasterData.Copy
      End If

      Return filteredItem
    End Function
  End Class
End Namespace

Namespace Silos.ProductionListItem
  ''' <summary>
  ''' Column names for the result table. ApplyLinq filters on JOBID, PRODUCTIONLISTID and
  ''' PRODUCTTYPEID.
  ''' </summary>
  Public Module Fields
    Public ACTUALITEMQTY As String = "ACTUALITEMQTY"
    Public AVAILABLEQTY As String = "AVAILABLEQTY"
    Public CURRENTSTOCKQTY As String = "CURRENTSTOCKQTY"
    Public ISNOTPICKTOPRODUCTION As String = "ISNOTPICKTOPRODUCTION"
    Public ISPICKTOPRODUCTION As String = "ISPICKTOPRODUCTION"
    ''' <summary>
    ''' ApplyLinq reads this column, PRODUCTIONLISTID and PRODUCTTYPEID as Integer?, so each must
    ''' hold integers or DBNull or the Field call throws.
    ''' </summary>
    Public JOBID As String = "JOBID"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTIONDATE As String = "PRODUCTIONDATE"
    Public PRODUCTIONLISTID As String = "PRODUCTIONLISTID"
    Public PRODUCTIONLISTITEMID As String = "PRODUCTIONLISTITEMID"
    Public PRODUCTIONLISTNO As String = "PRODUCTIONLISTNO"
    Public PRODUCTIONLISTSTATUSNAME As String = "PRODUCTIONLISTSTATUSNAME"
    Public PRODUCTIONLISTTYPENAME As String = "PRODUCTIONLISTTYPENAME"
    Public PRODUCTNAME As String = "PRODUCTNAME"
    Public PRODUCTOPTIONID As String = "PRODUCTOPTIONID"
    Public PRODUCTOPTIONNAME As String = "PRODUCTOPTIONNAME"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
    Public ROWNO As String = "ROWNO"
    Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
    Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
  End Module
End Namespace
