Namespace Silos.PurchaseOrderLine_Delivery
''' <summary>
''' A cache entry keyed only by PurchaseOrderLineID. It has no ApplyLinq, and its MasterData is
''' returned as loaded.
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
    'the MasterData property and is returned by the unmodified MasterData in this class, optionally
    'LINQ filtered at a higher layer for reads.

#Region " New(s), declare(s) "

    'This object may be extended at the client/nucleonic layers as there are cases where additional LINQ filters
    'may be required outside those satified by the parameters set below - these are eitehr named variables that
    'act as an exact match to the value of a column in a record in the data in Masterdata or they are UDTT arrays
    'of objects in which case, the array is compared with the values of the colum names on those objects in the
    'UDTT array, either inclusively or exclusively, determined by comparison level (see constant at module level)
    '-----------------------------------------------------------------------------------------------------------

    Public Property PurchaseOrderLineID As Integer?

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Sent to the procedure as given. Nothing means no line filter at the database.
    ''' </summary>
    Public Sub New(PurchaseOrderLineID As Integer?)
        Me.PurchaseOrderLineID = PurchaseOrderLineID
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
            Dim params As New List(Of SqlClient.SqlParameter)

            ' This name must match the stored procedure's parameter name. A new list is built on
            ' every read.
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderLineID))
            Return params

        End Get
    End Property

    'Collection of fields on which LINQ may filter
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim params As New List(Of SqlClient.SqlParameter)

            'Here we are typically adding filters that are not going to the database and will apply in LINQ only
            params.AddRange(SQLParameters)
            ' Holds the same single entry as SQLParameters.
            Return params

        End Get
    End Property

#End Region

End Class
End Namespace
