' Holds one cached result of the current-stock stored procedure along with the search values that
' produced it. The constructor stores those values, and SQLParameters turns them into the
' procedure's parameters. After the caller fills MasterData, ApplyLinq returns a copy whose rows
' are narrowed to the requested IDs. The cached item keeps its full row set, so later requests can
' filter it again.
#Region " Imports "

Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports System.Data.ParameterDirection

#End Region ' Imports 

Namespace Silos.Movement_CurrentStock

  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Sub New()
      MyBase.New
    End Sub

    ''' <summary>
    ''' The parameter names match the property names, so each assignment needs Me to set the
    ''' property rather than the argument.
    ''' </summary>
    Public Sub New(ByVal DBSearchText As String, ByVal CurrentStockID As Integer?, ByVal ProductID As Integer?, ByVal ProductTypeID As Integer?, ByVal StockLocationID As Integer?)
      Me.DBSearchText = DBSearchText
      Me.CurrentStockID = CurrentStockID
      Me.ProductID = ProductID
      Me.ProductTypeID = ProductTypeID
      Me.StockLocationID = StockLocationID
    End Sub

    Public Property DBSearchText As String

    Public Property CurrentStockID As Integer?

    Public Property ProductID As Integer?

    Public Property ProductTypeID As Integer?

    Public Property StockLocationID As Integer?

    ''' <summary>
    ''' Builds a new list on every read, always with these five parameters in this order; a null ID
    ''' is passed to CreateParameter as Nothing.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim parameterList As New List(Of SqlParameter)
        parameterList.Add(CreateParameter("DBSearchText", VarChar, Input, DBSearchText))
        parameterList.Add(CreateParameter("CurrentStockID", Int, Input, CurrentStockID))
        parameterList.Add(CreateParameter("ProductID", Int, Input, ProductID))
        parameterList.Add(CreateParameter("ProductTypeID", Int, Input, ProductTypeID))
        parameterList.Add(CreateParameter("StockLocationID", Int, Input, StockLocationID))
        Return parameterList
      End Get
    End Property

    ''' <summary>
    ''' Copies the SQL parameter list into a new list; ApplyLinq uses its count to choose between
    ''' filtering MasterData and copying it.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim parameterList As New List(Of SqlParameter)
        parameterList.AddRange(SQLParameters)
        Return parameterList
      End Get
    End Property

    Public Function ApplyLinq(ByVal CurrentStockID As Integer?, ByVal ProductID As Integer?, ByVal ProductTypeID As Integer?, ByVal StockLocationID As Integer?) As CacheItem

      ' The With block replaces the four IDs with the requested ones, while DBSearchText stays
      ' that of the cached item. For example, a cached item fetched with ProductID Nothing and a
      ' request for ProductID 5 gives a clone that holds only the rows whose PRODUCTID is 5.
      Dim clone As New CacheItem(Me.DBSearchText, Me.CurrentStockID, Me.ProductID, Me.ProductTypeID, Me.StockLocationID) With {
                  .CurrentStockID = CurrentStockID, .ProductID = ProductID, .ProductTypeID = ProductTypeID, .StockLocationID = StockLocationID, .CacheItemID = Me.CacheItemID, _
                  .CacheExpiryMins = Me.CacheExpiryMins, .ExpiryDateTime = Me.ExpiryDateTime, .ProcName = Me.ProcName, .RootName = Me.RootName}

      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim rowQuery As IEnumerable(Of DataRow) = Nothing
        Try
          ' A null filter matches every row, and a set filter keeps only the rows whose column
          ' equals it.
          rowQuery = From row In Me.MasterData Where (clone.CurrentStockID Is Nothing OrElse row.Field(Of Integer?)(Fields.CURRENTSTOCKID) = clone.CurrentStockID) AndAlso (clone.ProductID Is Nothing OrElse row.Field(Of Integer?)(Fields.PRODUCTID) = clone.ProductID) AndAlso (clone.ProductTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = clone.ProductTypeID) AndAlso (clone.StockLocationID Is Nothing OrElse row.Field(Of Integer?)(Fields.STOCKLOCATIONID) = clone.StockLocationID) Select row
        Catch x As Exception
          Throw New Exception("Linq filtering exception for Movement_CurrentStock", x)
        End Try
        ' CopyToDataTable throws on an empty sequence, so an empty result falls back to a
        ' schema-only table with the same columns.
        If rowQuery IsNot Nothing AndAlso rowQuery.Count > 0 Then
          clone.MasterData = rowQuery.CopyToDataTable
        Else
          ' Deliberately copy schema of MasterData
          clone.MasterData = Me.MasterData.Clone
        End If
      Else
        clone.MasterData = Me.MasterData.Copy
      End If

      Return clone

    End Function

  End Class

End Namespace
