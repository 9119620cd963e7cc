Namespace Silos.PurchaseOrderLine_DeliveryList
''' <summary>
''' A cache entry keyed by DeliveryStatusID and PurchaseOrderID. A Nothing value means that filter
''' was not applied when the data was loaded.
''' </summary>
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    'Parent Folder is DAL.Silos
    '-----------------------------------------------------
    'This class represents an individual item of cache and contains non-UDTT typre parameters determining
    'the uniqueness of the data it holds. By definition, the item in the collection as well as the object
    'making the request should be of the same type as the code requests UDTT arrays of the calling object's
    'properties, using those to compare the data in the item to return. Cache has a unique timestamp (Ticks)
    'Identifier and supports a sliding expiry allowing not only a maximum time to exist in ther cache but
    'also that tha cache item lapses from the last time it was used. The data it holds is represented by
    'the MasterData property and is returned by the ApplyLINQ method.

#Region " New(s), declare(s) "

    'This object may be extended at the client/nucleonic layers as there are cases where additional LINQ filters
    'may be required outside those satified by the parameters set below - these are eitehr named variables that
    'act as an exact match to the value of a column in a record in the data in Masterdata or they are UDTT arrays
    'of objects in which case, the array is compared with the values of the colum names on those objects in the
    'UDTT array, either inclusively or exclusively, determined by comparison level (see constant at module level)
    '-----------------------------------------------------------------------------------------------------------

    Public Property DeliveryStatusID As Integer?
    Public Property PurchaseOrderID As Integer?

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Each value is sent to the procedure as given. Nothing means no filter on that column, both
    ''' in the database call and in ApplyLinq.
    ''' </summary>
    Public Sub New(DeliveryStatusID As Integer?, PurchaseOrderID As Integer?)
        Me.DeliveryStatusID = DeliveryStatusID
        Me.PurchaseOrderID = PurchaseOrderID
    End Sub

#End Region

#Region " SQL, LINQ parameter list(s) "

    'Note that a read of MasterData represents the base data for this class/cache item, with all columns useful to the calling
    'instance application. For performance reasons therefore, there are no column specific reads but left column perpendicular
    'reads (EAV type), with additional properties not in the base dataset but used for filtering above, or middle of the Instance/
    'Base tables, DO support column specific reads. See LINQ column specific where used. These columns are used to return a subset 
    'of the base dataset to the calling instance app.

    'Used in the initial creation of the CacheItem - fields are all SQL fields, some inherited from the implemented CacheItem class, others from this class
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            ' A new list is built from the current property values on every read.
            Dim params As New List(Of SqlClient.SqlParameter)

            ' These names must match the stored procedure's parameter names, since the command is
            ' a stored procedure call.
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("DeliveryStatusID", SqlDbType.Int, ParameterDirection.Input, DeliveryStatusID))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
            Return params

        End Get
    End Property

    'Collection of fields on which LINQ may filter
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim params As New List(Of SqlClient.SqlParameter)

            'Here we are typically adding filters that are not going to the database and will apply in LINQ only
            params.AddRange(SQLParameters)
            ' Holds the same entries as SQLParameters, so its Count is 2.
            Return params

        End Get
    End Property

#End Region

#Region " ApplyLinq to MasterData(DataTable) if LINQ request by Proc method "

    'Check the following:
    '====================
    '1. That the data in the requested uswithin only returns what is not included in the Base Data (which just requires a reader)
    '2. That the filters conform to the data requested - Parent filters may be irrelevant here. I.e. Child datatable has
    '   used filters that actually belong to the parent data and NO other filter applies - in which case no LINQ is required -
    '   the developer may be tempted to apply LINQ but in fact no LINQ is required - working at parent level only
    '3. To LINQ independent of current filters - but also ensure you call the parent LINQ method in case there is a match in
    '   fields that conform to the parent and any LINQ filters have been cascaded down...

    Public Function ApplyLinq(DeliveryStatusID As Integer?) As CacheItem
        ' PurchaseOrderID is kept from this item, which the search matched exactly to the request.
        ' DeliveryStatusID is replaced just below by the value requested.
        Dim newItem As New CacheItem(Me.DeliveryStatusID, PurchaseOrderID)

        With newItem

            'Copy New LINQ Parameter(s) to the new item to be returned
            '=========================================================
            .DeliveryStatusID = DeliveryStatusID

            'Copy current cache item data over to the new item's data
            '========================================================
            .CacheItemID = CacheItemID
            .CacheExpiryMins = CacheExpiryMins
            ' Copied so the caller sees the expiry of the cached entry it came from.
            .ExpiryDateTime = ExpiryDateTime

            'Copy proc names to the new item
            .ProcName = ProcName
            .RootName = RootName

            'LINQ - Return data required to new item.MasterData property
            'Check we have Linq Parameters and also RowStateFilter value
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                'The main (Non-Framework) code here performs data table filtering to get the desired rows, the copy of the data table 
                'is returned to the requesting business object and ultimately on to the client

                'Since LINQ tries to return a single value if parameters are passed in which have one record in common, if we ask for something
                'which has not been cached at all then LINQ will throw an error. So we return a clone of the table instead (empty of data) and return 
                'that to the calling instance
                Dim results As IEnumerable(Of DataRow)
                Try
                    ' A Nothing status keeps every row. Otherwise only rows whose DELIVERYSTATUSID
                    ' equals it are kept, and rows with a null status compare as Nothing and drop
                    ' out. The query is deferred, so it actually runs at results.Count below,
                    ' outside this Try.
                    results = From row In MasterData
                              Where (Not newItem.DeliveryStatusID.HasValue OrElse If(newItem.DeliveryStatusID Is Nothing, False, row.Field(Of Integer?)(Fields.DELIVERYSTATUSID) = newItem.DeliveryStatusID)
                              )
                              Select row

                Catch ex As Exception
                    ' Keeps the original exception as InnerException under a message naming this
                    ' silo.
                    Throw New Exception($"Linq filtering exception for PurchaseOrderLine_DeliveryList", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence. Zero matches therefore return Clone
                ' instead: the same columns and no rows.
                If results IsNot Nothing AndAlso results.Count > 0 Then
                    'Copy the data from the DataRow array into a temporary DataTable to return to the calling code
                    'This is needed as LINQ only returns results into a data row
                    .MasterData = results.CopyToDataTable    'This will return typed columns for the calling code

                Else

                    'Since LINQ tries to return a single value if parameters are passed in which have one record in common, if we ask for something
                    'which has not been cached at all then LINQ will throw an error. So we return a clone of the table instead (empty of data) and return 
                    'that to the calling instance
                    .MasterData = MasterData.Clone
                End If

            Else
                'When no LINQ required simply copy the data table to the new item and return that
                'Copy may be required as Items may be used by multiple callers - this ensures data integrity for other code that has already read from a cache item
                .MasterData = MasterData.Copy
            End If

            ' The returned item is not in CacheItemList, and its MasterData is a separate table
            ' from the cached one.
            Return newItem
        End With

    End Function

#End Region

End Class
End Namespace
