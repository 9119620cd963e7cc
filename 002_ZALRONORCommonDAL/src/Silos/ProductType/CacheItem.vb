Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.ProductType
''' <summary>
''' Cache entry for product types. Its two flags are both the stored procedure parameters and the
''' filter that ApplyLinq applies to the cached rows.
''' </summary>
Public Class CacheItem : Inherits DAL.Framework.CacheItem
    Public Property IsActive As Boolean
    Public Property IsNotProductSelection As Boolean

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim list As New List(Of SqlParameter)
            list.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive))
            list.Add(ParameterHelper.CreateParameter("IsNotProductSelection", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotProductSelection))
            Return list
        End Get
    End Property

    ''' <summary>
    ''' Forms the CacheItem Properties so Linq expression is built from CacheItem args.  It is a binding exercise
    ''' i.e. given Property names and CacheItem Property names are the same, the given property value is compared
    ''' with the cacheItem property value. 
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim list As New List(Of SqlParameter)
            list.AddRange(Me.SQLParameters)
            Return list
        End Get
    End Property

    Sub New()

    End Sub
    Sub New(ByVal IsActive As Boolean, IsNotProductSelection As Boolean)
        Me.IsActive = IsActive
        Me.IsNotProductSelection = IsNotProductSelection
    End Sub
    ''' <summary>
    ''' upstream layers call SearchCache.Get, which calls cacheitem.ApplyLinq, which filters the data 
    ''' and returns a cacheitem which is returned to the top layer
    ''' </summary>
    Public Function ApplyLinq(ByVal IsActive As Boolean, IsNotProductSelection As Boolean) As CacheItem


        ' The caller's flags replace the copied ones, so the filter below and the returned item
        ' use the arguments, not this item's flags.
        Dim result As New CacheItem(Me.IsActive, Me.IsNotProductSelection)
        result.IsActive = IsActive
        result.IsNotProductSelection = IsNotProductSelection
        result.CacheItemID = Me.CacheItemID
        result.CacheExpiryMins = Me.CacheExpiryMins
        result.ExpiryDateTime = Me.ExpiryDateTime
        result.ProcName = Me.ProcName
        result.RootName = Me.RootName
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

            Dim filteredRows As IEnumerable(Of DataRow)
            Try
                ' A False flag applies no filter on its column, and True keeps only rows whose
                ' column is True. For example, IsActive True with IsNotProductSelection False
                ' keeps every active row.
                filteredRows = (From row In MasterData.AsEnumerable() _
                                Where (Not result.IsActive OrElse result.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)) _
                                    AndAlso (Not result.IsNotProductSelection OrElse result.IsNotProductSelection AndAlso row.Field(Of Boolean)(Fields.ISNOTPRODUCTSELECTION)) _
                                Select row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for ProductType", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so an empty result takes the cloned
            ' schema instead.
            If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                result.MasterData = filteredRows.CopyToDataTable()
            Else '----- Return an empty table with the right structure for binding to controls if no records satisfy the Linq expression -------
                result.MasterData = Me.MasterData.Clone()
            End If

        Else
            ' Copy returns rows and schema in a new table, so callers cannot change the cached
            ' MasterData.
            result.MasterData = Me.MasterData.Copy()
        End If
        Return result
    End Function

End Class
End Namespace
