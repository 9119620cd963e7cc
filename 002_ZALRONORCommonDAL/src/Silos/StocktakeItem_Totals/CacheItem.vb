' Holds one cached stocktake totals result together with the five filter values it was loaded
' with, and turns those values into stored-procedure parameters. API.Get builds one per request
' and runs the procedure with SQLParameters. It then caches the item and calls ApplyLinq to return
' a copy of the rows narrowed to the caller's filters. MasterData, CacheItemID and ExpiryDateTime
' come from the DAL.Framework.CacheItem base.
Imports ZALRONOR.Common.DAL.Helpers.ParameterHelper

Namespace Silos.StocktakeItem_Totals
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    ''' <summary>
    ''' API.Get treats a False flag or a Nothing ID as "not filtered on this field" when deciding
    ''' whether this item can serve a request.
    ''' </summary>
    Public Property IsNotAsPlanned As Boolean
    Public Property IsNotEmptyLocation As Boolean
    Public Property ProductID As Integer?
    Public Property ProductTypeID As Integer?
    Public Property StocktakeID As Integer?

    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
        Get
            ' Builds a new list of five new input parameters on each read, one per filter
            ' property, in the same order.
            Dim params As New List(Of SqlClient.SqlParameter)
            params.Add(CreateParameter("IsNotAsPlanned", SqlDbType.Bit, ParameterDirection.Input, IsNotAsPlanned))
            params.Add(CreateParameter("IsNotEmptyLocation", SqlDbType.Bit, ParameterDirection.Input, IsNotEmptyLocation))
            params.Add(CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
            params.Add(CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
            params.Add(CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID))
            Return params
        End Get
    End Property


    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
        Get
            ' Copies SQLParameters, so it always holds five entries and ApplyLinq always takes its
            ' filtering branch.
            Dim params As New List(Of SqlClient.SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Used by API.Get with the request's values and by ApplyLinq to seed its copy.
    ''' </summary>
    Public Sub New(IsNotAsPlanned As Boolean, IsNotEmptyLocation As Boolean, ProductID As Integer?, ProductTypeID As Integer?, StocktakeID As Integer?)
        Me.IsNotAsPlanned = IsNotAsPlanned
        Me.IsNotEmptyLocation = IsNotEmptyLocation
        Me.ProductID = ProductID
        Me.ProductTypeID = ProductTypeID
        Me.StocktakeID = StocktakeID
    End Sub

    ''' <summary>
    ''' Returns a new item over a copy of the rows that pass the requested flags and IDs;
    ''' StocktakeID is kept from this item, since API.Get already required it to match.
    ''' </summary>
    Public Function ApplyLinq(ByVal IsNotAsPlanned As Boolean, ByVal IsNotEmptyLocation As Boolean, ByVal ProductID As Integer?, ByVal ProductTypeID As Integer?) As CacheItem
        ' Seeded with this item's filters, then lines below overwrite four of them with the
        ' requested values, which drive the row filter.
        Dim retDoc As New CacheItem(
            Me.IsNotAsPlanned,
            Me.IsNotEmptyLocation,
            Me.ProductID,
            Me.ProductTypeID,
            StocktakeID
        )

        retDoc.IsNotAsPlanned = IsNotAsPlanned
        retDoc.IsNotEmptyLocation = IsNotEmptyLocation
        retDoc.ProductID = ProductID
        retDoc.ProductTypeID = ProductTypeID

        ' Carries over cache id, lifetime and expiry so the copy reports the same identity as the
        ' cached item.
        retDoc.CacheItemID = CacheItemID
        retDoc.CacheExpiryMins = CacheExpiryMins
        retDoc.ExpiryDateTime = ExpiryDateTime

        retDoc.ProcName = ProcName
        retDoc.RootName = RootName

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            'If only some rows were loaded from the database, check whether the rows in the cache contains all of the rows matching the user's filter
            Dim rows As IEnumerable(Of DataRow)
            Try
                rows = (From row In MasterData).Where(Function(row)
                                                          Dim matchResult As Boolean? = Nothing

                                                          ' A True flag keeps only rows whose column is true;
                                                          ' a False flag filters nothing (IsNotAsPlanned True
                                                          ' drops a row with ISNOTASPLANNED False).
                                                          If retDoc.IsNotAsPlanned AndAlso (retDoc.IsNotAsPlanned AndAlso Not row.Field(Of Boolean)(Fields.ISNOTASPLANNED)) Then Return False

                                                          If retDoc.IsNotEmptyLocation AndAlso (retDoc.IsNotEmptyLocation AndAlso Not row.Field(Of Boolean)(Fields.ISNOTEMPTYLOCATION)) Then Return False

                                                          ' With a requested ProductID the row must equal it;
                                                          ' a null PRODUCTID makes the comparison Nothing,
                                                          ' which skips the type check and ends as False.
                                                          If retDoc.ProductID.HasValue Then
                                                              If Not retDoc.ProductID.HasValue Then Return False Else matchResult = (row.Field(Of Integer?)(Fields.PRODUCTID) = retDoc.ProductID)
                                                          Else
                                                              matchResult = True
                                                          End If

                                                          If matchResult Then
                                                              ' ProductTypeID is checked only after the product
                                                              ' check passed.
                                                              If retDoc.ProductTypeID.HasValue Then
                                                                  If Not retDoc.ProductTypeID.HasValue Then Return False Else matchResult = (row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = retDoc.ProductTypeID)
                                                              Else
                                                                  matchResult = True
                                                              End If
                                                          End If


                                                          ' Example, request product 7 and type 3: row (7,3)
                                                          ' is kept, (7,4) is dropped, and (8,3) is dropped
                                                          ' without checking its type.
                                                          Return If(matchResult, False)
                                                      End Function).Select(Function(row) row)
            Catch ex As Exception
                ' Wraps failures with the cache name so the caller can tell which filter failed.
                Throw New Exception("Linq filtering exception for StocktakeItem_Totals", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so an empty result uses Clone instead:
            ' same columns, no rows.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                retDoc.MasterData = rows.CopyToDataTable
            Else 'No rows matched the filters or there were no rows in the database to begin with.
                retDoc.MasterData = MasterData.Clone
            End If
        Else 'No filtering required
            ' Copy gives the caller its own rows, so edits never reach the cached table.
            retDoc.MasterData = MasterData.Copy
        End If

        Return retDoc
    End Function
End Class
End Namespace
