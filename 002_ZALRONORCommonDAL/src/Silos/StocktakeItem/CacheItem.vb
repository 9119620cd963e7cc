Namespace Silos.StocktakeItem

  ''' <summary>
  ''' One cached load: the seven filter values it was loaded with, plus the rows. Those values
  ''' decide whether a later request may reuse it.
  ''' </summary>
  Public Class [CacheItem]
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem

    Public Property CountByUID As Integer?
    ''' <summary>
    ''' Not nullable, so False stands for no filter, both when matching cached items and in
    ''' ApplyLinq.
    ''' </summary>
    Public Property IsNotAsPlanned As Boolean
    Public Property IsNotEmptyLocation As Boolean
    Public Property ProductID As Integer?
    Public Property ProductTypeID As Integer?
    Public Property StockLocationID As Integer?
    Public Property StocktakeID As Integer?

    ''' <summary>
    ''' Every read builds new parameter objects and always passes all seven values, including those
    ''' left as Nothing.
    ''' </summary>
    Public ReadOnly Property [SQLParameters] As List(Of SqlClient.SqlParameter)
      ' This function creates the list of parameters we'll pass to the database to load data for this cache instance.
      ' Basically, these are the parameters that deviate from the defaults. Any parameters that are not passed will use their
      ' defaults as defined in the sp, which are (almost always) to return "all". Note: this doesn't apply to parameters that
      ' support filtering/sorting, which *never* get passed because we always load a full (but limited) dataset based on just
      ' the parent/FK parameters (if any), and then apply the filtering and sorting in memory.
      Get
        Dim dbParams As New List(Of SqlClient.SqlParameter)
        dbParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("CountByUID", SqlDbType.Int, ParameterDirection.Input, CountByUID))
        dbParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNotAsPlanned", SqlDbType.Bit, ParameterDirection.Input, IsNotAsPlanned))
        dbParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNotEmptyLocation", SqlDbType.Bit, ParameterDirection.Input, IsNotEmptyLocation))
        dbParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
        dbParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
        dbParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))
        dbParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID))
        Return dbParams
      End Get
    End Property

    ' This function creates the list of parameters we'll use to compare the properties of this instance to apply linq filters.
    ' LinqParameters is a list of parameters *including sorting/filtering* whose values typically deviate from the defaults.
    ' They only get passed for sorting/filtering, and only when some kind of filter/sort is applied. As such, LinqParameters
    ' is a superset of SQLParameters, and are passed to the ApplyLinq function when it's actually applied.
    Public ReadOnly Property [LinqParameters] As List(Of SqlClient.SqlParameter)
      ' This function creates the list of parameters we'll use to compare the properties of this instance.
      Get
        ' Holds only the SQL parameters, so the list always has seven entries and the count check
        ' in ApplyLinq always passes.
        Dim linqParams As New List(Of SqlClient.SqlParameter)
        linqParams.AddRange(Me.SQLParameters)
        Return linqParams
      End Get
    End Property

    Public Sub New()
    End Sub

    ' Remember, all these parameters are used in identifying a "unique" or reusable cache instance when checking, adding, or
    ' removing from the cache.
    Public Sub New([CountByUID] As Integer?, [IsNotAsPlanned] As Boolean, [IsNotEmptyLocation] As Boolean, [ProductID] As Integer?, [ProductTypeID] As Integer?, [StockLocationID] As Integer?, [StocktakeID] As Integer?)
      Me.CountByUID = [CountByUID]
      Me.IsNotAsPlanned = [IsNotAsPlanned]
      Me.IsNotEmptyLocation = [IsNotEmptyLocation]
      Me.ProductID = [ProductID]
      Me.ProductTypeID = [ProductTypeID]
      Me.StockLocationID = [StockLocationID]
      Me.StocktakeID = [StocktakeID]
    End Sub

    ' This function applies the linq sorting/filtering operations to return a view of data. We always work from the raw data
    ' stored in MasterData, and create a filtered view into a copy, which gets stored in ActiveData.
    Public Function ApplyLinq([CountByUID] As Integer?, [IsNotAsPlanned] As Boolean, [IsNotEmptyLocation] As Boolean, [ProductID] As Integer?, [ProductTypeID] As Integer?, [StockLocationID] As Integer?) As CacheItem
      ' StocktakeID comes from this item because ApplyLinq takes none. The request's values then
      ' replace the other filters below.
      Dim linqFilteredCache As New CacheItem(Me.CountByUID, Me.IsNotAsPlanned, Me.IsNotEmptyLocation, Me.ProductID, Me.ProductTypeID, Me.StockLocationID, StocktakeID)
      linqFilteredCache.[CountByUID] = [CountByUID]
      linqFilteredCache.[IsNotAsPlanned] = [IsNotAsPlanned]
      linqFilteredCache.[IsNotEmptyLocation] = [IsNotEmptyLocation]
      linqFilteredCache.[ProductID] = [ProductID]
      linqFilteredCache.[ProductTypeID] = [ProductTypeID]
      linqFilteredCache.[StockLocationID] = [StockLocationID]
      linqFilteredCache.CacheItemID = Me.CacheItemID
      linqFilteredCache.CacheExpiryMins = Me.CacheExpiryMins
      linqFilteredCache.ExpiryDateTime = Me.ExpiryDateTime
      linqFilteredCache.ProcName = Me.ProcName
      linqFilteredCache.RootName = Me.RootName
      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim query As IEnumerable(Of DataRow)
        Try
          ' Nothing or False skips a filter. A set integer filter drops rows whose column is NULL,
          ' because the comparison gives Nothing and Where treats that as False. Example:
          ' ProductID 5 keeps only rows with PRODUCTID 5. The query is deferred, so errors from
          ' row.Field surface at query.Count below, outside this Try.
          query = From row In Me.MasterData
                  Where (linqFilteredCache.[CountByUID] Is Nothing OrElse (linqFilteredCache.[CountByUID] IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.COUNTBYUID) = linqFilteredCache.[CountByUID])) _
                    AndAlso (Not linqFilteredCache.IsNotAsPlanned OrElse (linqFilteredCache.IsNotAsPlanned AndAlso row.Field(Of Boolean)(Fields.ISNOTASPLANNED))) _
                    AndAlso (Not linqFilteredCache.IsNotEmptyLocation OrElse (linqFilteredCache.IsNotEmptyLocation AndAlso row.Field(Of Boolean)(Fields.ISNOTEMPTYLOCATION))) _
                    AndAlso (linqFilteredCache.[ProductID] Is Nothing OrElse (linqFilteredCache.[ProductID] IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCTID) = linqFilteredCache.[ProductID])) _
                    AndAlso (linqFilteredCache.[ProductTypeID] Is Nothing OrElse (linqFilteredCache.[ProductTypeID] IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = linqFilteredCache.[ProductTypeID])) _
                    AndAlso (linqFilteredCache.[StockLocationID] Is Nothing OrElse (linqFilteredCache.[StockLocationID] IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.STOCKLOCATIONID) = linqFilteredCache.[StockLocationID]))
                  Select row
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for StocktakeItem", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so no match yields a Clone with the same
        ' columns and no rows. Count and CopyToDataTable each run the filter.
        If query IsNot Nothing AndAlso query.Count > 0 Then
          ' set the filtered data
          linqFilteredCache.MasterData = query.CopyToDataTable
        Else
          ' set the filtered data (empty)
          linqFilteredCache.MasterData = Me.MasterData.Clone
        End If
      Else
        ' Copy gives the caller its own rows, so changes never reach the cached MasterData.
        linqFilteredCache.MasterData = Me.MasterData.Copy
      End If

      Return linqFilteredCache

    End Function


  End Class

End Namespace
