' Cache entry for the list silo. It carries the five request keys, turns them into stored
' procedure parameters and produces filtered copies of its cached rows. API.Get stores one of
' these per database load and returns the result of ApplyLinq on it. That method only reads the
' cached MasterData and never changes it.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.StockAllocation_Available_List

Public Class CacheItem
  Inherits DAL.Framework.CacheItem

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(DBSearchText As String, ClientID As Integer?, JobID As Integer?, ProductID As Integer?, ProductTypeID As Integer?)
    Me.DBSearchText = DBSearchText
    Me.ClientID = ClientID
    Me.JobID = JobID
    Me.ProductID = ProductID
    Me.ProductTypeID = ProductTypeID
  End Sub

  Public Property [DBSearchText] As String
  Public Property [ClientID] As Integer?
  Public Property [JobID] As Integer?
  Public Property [ProductID] As Integer?
  Public Property [ProductTypeID] As Integer?

  ''' <summary>
  ''' Built afresh on each read. The parameter names and SQL types here must fit the stored
  ''' procedure's signature, with VarChar for the search text and Int for the four ID keys.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim tmpSqlParams As New System.Collections.Generic.List(Of SqlClient.SqlParameter)
      tmpSqlParams.Add(CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, [DBSearchText]))
      tmpSqlParams.Add(CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, [ClientID]))
      tmpSqlParams.Add(CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, [JobID]))
      tmpSqlParams.Add(CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, [ProductID]))
      tmpSqlParams.Add(CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, [ProductTypeID]))
      Return tmpSqlParams
    End Get
  End Property

  ''' <summary>
  ''' Holds exactly the five SQLParameters entries.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim tmpLinqParams As New System.Collections.Generic.List(Of SqlClient.SqlParameter)
      tmpLinqParams.AddRange(SQLParameters)

      Return tmpLinqParams

    End Get
  End Property

  ''' <summary>
  ''' Returns a new item that keeps this item's search text and product type but takes the requested
  ''' ClientID, JobID and ProductID. Its rows are filtered to match. Only the identity, expiry and
  ''' name fields set below are copied from the cached item; other base members keep the new
  ''' instance's values.
  ''' </summary>
  Public Function ApplyLinq(ClientID As Integer?, JobID As Integer?, ProductID As Integer?) As CacheItem

    Dim ReturnItem As New CacheItem([DBSearchText], Me.ClientID, Me.JobID, Me.ProductID, [ProductTypeID])

      ReturnItem.ClientID = ClientID
      ReturnItem.JobID = JobID
      ReturnItem.ProductID = ProductID

    ReturnItem.CacheItemID = CacheItemID
    ReturnItem.CacheExpiryMins = CacheExpiryMins
    ReturnItem.ExpiryDateTime = ExpiryDateTime
    ReturnItem.ProcName = ProcName
    ReturnItem.RootName = RootName

    If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
      Dim QueryResult As IEnumerable(Of DataRow)
      Try
        ' Each filter that is not Nothing keeps only rows whose column equals it, and a Nothing
        ' filter keeps every row. Example: ClientID 12, JobID Nothing and ProductID 3 keep the
        ' rows with client 12 and product 3. The query is lazy, so rows are read only when Count
        ' and CopyToDataTable run below.
        QueryResult = From row In MasterData.AsEnumerable
                      Where (ReturnItem.ClientID Is Nothing OrElse (ReturnItem.ClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = ReturnItem.ClientID)) AndAlso
                            (ReturnItem.JobID Is Nothing OrElse (ReturnItem.JobID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.JOBID) = ReturnItem.JobID)) AndAlso
                            (ReturnItem.ProductID Is Nothing OrElse (ReturnItem.ProductID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCTID) = ReturnItem.ProductID))
                      Select row
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for StockAllocation_Available_List", ex)
      End Try

        ' An empty match goes to Clone, which gives an empty table with the same columns, because
        ' CopyToDataTable throws on an empty sequence.
        If QueryResult IsNot Nothing AndAlso QueryResult.Count > 0 Then
          ReturnItem.MasterData = QueryResult.CopyToDataTable
        Else
          ReturnItem.MasterData = MasterData.Clone
        End If
      Else
        ' Copy duplicates both schema and rows, so the caller again gets its own table.
        ReturnItem.MasterData = MasterData.Copy
      End If

    Return ReturnItem

  End Function

End Class


End Namespace
