' Holds one cache key for usp_GetMovement_CurrentStockReq: the client, the job, two flags and
' three optional product, type and supplier filters. It turns those values into stored-procedure
' parameters and, through ApplyLinq, gives each request its own view of the cached rows. The API
' fills MasterData once per key. ApplyLinq then narrows those rows to the product, type and
' supplier asked for, keeping the cached table unchanged.
Namespace Silos.Movement_CurrentStockReq
Public Class CacheItem
   Inherits Framework.CacheItem


#Region " Tool Generated Properties "

   Public Property ClientID As System.Nullable(Of Integer)
   Public Property IsConsumable As Boolean
   Public Property IsPurchaseReq As Boolean
   Public Property JobID As System.Nullable(Of Integer)
   Public Property ProductID As System.Nullable(Of Integer)
   Public Property ProductTypeID As System.Nullable(Of Integer)
   Public Property SupplierID As System.Nullable(Of Integer)

   ''' <summary>
   ''' Builds a new list on each read, with one parameter per key value, named after the procedure's
   ''' parameters.
   ''' </summary>
   Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
         Dim _SQLParameters As New List(Of SqlClient.SqlParameter)
         _SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
         _SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("IsConsumable", SqlDbType.Bit, ParameterDirection.Input, IsConsumable))
         _SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("IsPurchaseReq", SqlDbType.Bit, ParameterDirection.Input, IsPurchaseReq))
         _SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
         _SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
         _SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
         _SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))

         Return _SQLParameters
      End Get
   End Property

#End Region

#Region " Tool Generated Properties - Linq Filtering Parameter Values "

   ''' <summary>
   ''' Holds the same seven parameters as SQLParameters; a non-empty list is what turns on the row
   ''' filtering in ApplyLinq.
   ''' </summary>
   Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
         Dim _LinqParameters As New List(Of SqlClient.SqlParameter)
         _LinqParameters.AddRange(SQLParameters)

         Return _LinqParameters
      End Get

   End Property

#End Region


#Region " Constructor Methods "

   Public Sub New()
      MyBase.New()
   End Sub

   ''' <summary>
   ''' Copies the seven key values. The API uses this to build a request key that either matches a
   ''' cached entry or becomes a new one.
   ''' </summary>
   Public Sub New(
                       ByVal ClientID As System.Nullable(Of Integer), _
       ByVal IsConsumable As Boolean, _
       ByVal IsPurchaseReq As Boolean, _
       ByVal JobID As System.Nullable(Of Integer), _
       ByVal ProductID As System.Nullable(Of Integer), _
       ByVal ProductTypeID As System.Nullable(Of Integer), _
       ByVal SupplierID As System.Nullable(Of Integer) _
       )

      Me.ClientID = ClientID
      Me.IsConsumable = IsConsumable
      Me.IsPurchaseReq = IsPurchaseReq
      Me.JobID = JobID
      Me.ProductID = ProductID
      Me.ProductTypeID = ProductTypeID
      Me.SupplierID = SupplierID
   End Sub


#End Region

#Region " Linq Filtering Methods "

   Public Function ApplyLinq(
                              ByVal ProductID As System.Nullable(Of Integer), _
       ByVal ProductTypeID As System.Nullable(Of Integer), _
       ByVal SupplierID As System.Nullable(Of Integer) _
       ) As CacheItem
      ' Starts from this entry's key, then replaces the three row filters with the requested
      ' values. The copy describes what was asked for, not what was fetched.
      Dim filteredCacheItem As CacheItem = New CacheItem(ClientID, IsConsumable, IsPurchaseReq, JobID, Me.ProductID, Me.ProductTypeID, Me.SupplierID)

      filteredCacheItem.ProductID = ProductID
      filteredCacheItem.ProductTypeID = ProductTypeID
      filteredCacheItem.SupplierID = SupplierID


      ' Carries over the identity and expiry details, so the returned copy reports the cached
      ' entry's origin.
      filteredCacheItem.CacheItemID = Me.CacheItemID
      filteredCacheItem.CacheExpiryMins = Me.CacheExpiryMins
      filteredCacheItem.ExpiryDateTime = Me.ExpiryDateTime
      filteredCacheItem.ProcName = Me.ProcName
      filteredCacheItem.RootName = Me.RootName


      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
         Dim filteredData As System.Collections.Generic.IEnumerable(Of DataRow)

         Try
            ' A filter left as Nothing puts no limit on rows. Example: ProductID 5 with
            ' ProductTypeID and SupplierID Nothing keeps every row whose product column equals 5.
            filteredData = From row As DataRow In MasterData
               Where _
               (filteredCacheItem.ProductID Is Nothing OrElse (filteredCacheItem.ProductID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCTID) = filteredCacheItem.ProductID)) _
   AndAlso (filteredCacheItem.ProductTypeID Is Nothing OrElse (filteredCacheItem.ProductTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = filteredCacheItem.ProductTypeID)) _
   AndAlso (filteredCacheItem.SupplierID Is Nothing OrElse (filteredCacheItem.SupplierID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.SUPPLIERID) = filteredCacheItem.SupplierID)) _
               Select row

         Catch ex As Exception
            ' Any error raised while building the query is wrapped, with this procedure's name in
            ' the message.
            Throw New Exception("Linq filtering exception for Movement_CurrentStockReq", ex)
         End Try

         ' CopyToDataTable throws on an empty sequence, so the empty case is handled apart.
         If filteredData IsNot Nothing AndAlso filteredData.Count > 0 Then
            filteredCacheItem.MasterData = filteredData.CopyToDataTable
         Else
            ' Clone copies the columns but no rows, so callers get an empty table of the same
            ' shape.
            filteredCacheItem.MasterData = MasterData.Clone ' don't forget to source the structure etc
         End If
      Else
         ' Copy duplicates the schema and all rows, leaving the cached table separate from the one
         ' returned.
         filteredCacheItem.MasterData = MasterData.Copy
      End If


      Return filteredCacheItem
   End Function


#End Region


End Class
End Namespace
