' Describes one cached contact query: its four filter values, the SQL parameters built from them,
' and the cached table inherited from the framework CacheItem. ApplyLinq takes an already loaded
' item and returns a new one holding only the MasterData rows that match new filter values. The
' new item keeps this item's cache ID, expiry, procedure and root name. A null ID or a False
' IsActive means that filter is not applied.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data.SqlClient


Namespace Silos.Contact
Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem

    Public Property ClientID As Integer?

    Public Property ContactID As Integer?

    Public Property IsActive As Boolean

    Public Property SupplierID As Integer?

    ''' <summary>
    ''' Builds a new list on each read, one input parameter per filter in a fixed order: ClientID,
    ''' ContactID, IsActive, SupplierID. Null IDs are passed to ParameterHelper as they are.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim ret As New List(Of SqlParameter)
            ret.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            ret.Add(ParameterHelper.CreateParameter("ContactID", SqlDbType.Int, ParameterDirection.Input, ContactID))
            ret.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            ret.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate list copied from SQLParameters, so it always holds the same four
    ''' parameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim ret As New List(Of SqlParameter)
            ret.AddRange(SQLParameters)
            Return ret
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal ClientID As Nullable(Of Integer), ByVal ContactID As Nullable(Of Integer), ByVal IsActive As Boolean, ByVal SupplierID As Nullable(Of Integer))
        Me.ClientID = ClientID
        Me.ContactID = ContactID
        Me.IsActive = IsActive
        Me.SupplierID = SupplierID
    End Sub

    ''' <summary>
    ''' Returns a new item rather than changing this one, so the cached MasterData is never changed
    ''' by filtering. For example, (5, Nothing, True, Nothing) keeps only rows with CLIENTID 5 and
    ''' ISACTIVE true, whatever their contact or supplier.
    ''' </summary>
    Public Function ApplyLinq(ByVal ClientID As Nullable(Of Integer), ByVal ContactID As Nullable(Of Integer), ByVal IsActive As Boolean, ByVal SupplierID As Nullable(Of Integer)) As ZALRONOR.Common.DAL.Silos.Contact.CacheItem
        ' The new item starts with this item's filter values, which are then replaced by the
        ' arguments. The cache metadata is copied so the result stays tied to the same cache
        ' entry.
        Dim ret As New CacheItem(Me.ClientID, Me.ContactID, Me.IsActive, Me.SupplierID)
        ret.ClientID = ClientID
        ret.ContactID = ContactID
        ret.IsActive = IsActive
        ret.SupplierID = SupplierID
        ret.CacheItemID = CacheItemID
        ret.CacheExpiryMins = CacheExpiryMins
        ret.ExpiryDateTime = ExpiryDateTime
        ret.ProcName = ProcName
        ret.RootName = RootName

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            'Apply Linq filtering
            Dim resultRows As IEnumerable(Of DataRow)
            Try
                ' Each clause passes when its filter is unset. IsActive False matches both active
                ' and inactive rows; True keeps only rows whose ISACTIVE field is true.
                resultRows = (From row In MasterData
                Where ((Not ret.ClientID.HasValue OrElse (row.Field(Of Integer?)(Fields.CLIENTID) = ret.ClientID)) _
        AndAlso ((Not ret.ContactID.HasValue OrElse (row.Field(Of Integer?)(Fields.CONTACTID) = ret.ContactID)) _
        AndAlso ((ret.IsActive = False OrElse (ret.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) _
        AndAlso ((Not ret.SupplierID.HasValue OrElse (row.Field(Of Integer?)(Fields.SUPPLIERID) = ret.SupplierID))))))
                Select row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Contact", ex)
            End Try
            If resultRows IsNot Nothing AndAlso resultRows.Count > 0 Then
                ' CopyToDataTable throws on an empty sequence, so that case takes the Clone branch
                ' instead.
                ret.MasterData = resultRows.CopyToDataTable()
            Else
                ' Clone copies only the columns, giving an empty table with the same schema rather
                ' than Nothing.
                ret.MasterData = MasterData.Clone()
            End If
        Else
            ' No Filtering so just copy the Master Data.
            ret.MasterData = MasterData.Copy()
        End If

        Return ret
    End Function

End Class
End Namespace
