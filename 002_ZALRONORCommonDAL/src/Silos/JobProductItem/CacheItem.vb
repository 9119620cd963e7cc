' Defines the cache entry for job product item queries, holding four filter values and the cached
' result table. SQLParameters turns the current filter values into stored-procedure parameters,
' and LinqParameters wraps the same list for a non-empty check. ApplyLinq builds a new entry with
' the caller's filters, copies the base identity and expiry values, then filters this entry's
' MasterData in memory. MasterData must already be set before ApplyLinq is called.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.JobProductItem

    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property IsNotConsumable As Boolean
        Public Property JobID As Integer?
        Public Property JobProductItemID As Integer?
        Public Property ProductTypeID As Integer?

        ''' <summary>
        ''' Creates new parameter objects on every read from the current property values, always in
        ''' the order IsNotConsumable, JobID, JobProductItemID, ProductTypeID.
        ''' </summary>
        ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim paramList As New List(Of SqlParameter)
                paramList.Add(ParameterHelper.CreateParameter("IsNotConsumable", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotConsumable))
                paramList.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, Me.JobID))
                paramList.Add(ParameterHelper.CreateParameter("JobProductItemID", SqlDbType.Int, ParameterDirection.Input, Me.JobProductItemID))
                paramList.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ProductTypeID))
                Return paramList
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list holding the same parameters as one SQLParameters read; ApplyLinq
        ''' uses it only to decide whether to filter.
        ''' </summary>
        ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim paramList As New List(Of SqlParameter)
                paramList.AddRange(Me.SQLParameters)
                Return paramList
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(ByVal isNotConsumable As Boolean, ByVal jobID As Integer?, ByVal jobProductItemID As Integer?, ByVal productTypeID As Integer?)
            Me.IsNotConsumable = isNotConsumable
            Me.JobID = jobID
            Me.JobProductItemID = jobProductItemID
            Me.ProductTypeID = productTypeID
        End Sub

        Public Function ApplyLinq(ByVal isNotConsumable As Boolean, ByVal jobID As Integer?, ByVal jobProductItemID As Integer?, ByVal productTypeID As Integer?) As CacheItem
            ' The constructor gets this entry's values, but the With block then replaces all four
            ' with the arguments, so the new entry carries the caller's filters.
            Dim newItem As New CacheItem(Me.IsNotConsumable, Me.JobID, Me.JobProductItemID, Me.ProductTypeID) With {
                .IsNotConsumable = isNotConsumable,
                .JobID = jobID,
                .JobProductItemID = jobProductItemID,
                .ProductTypeID = productTypeID
            }
            ' copy the base cache item props
            newItem.CacheItemID = Me.CacheItemID
            newItem.CacheExpiryMins = Me.CacheExpiryMins
            newItem.ExpiryDateTime = Me.ExpiryDateTime
            newItem.ProcName = Me.ProcName
            newItem.RootName = Me.RootName

            ' now apply the linq filtering to the new cache item
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim filteredRows As IEnumerable(Of DataRow)
                Try
                    ' An unset filter keeps every row; a set one must match. For example, with
                    ' JobID 7, rows with JOBID 7 stay, while 8 or NULL drop out because a nullable
                    ' comparison with NULL is not True. IsNotConsumable True keeps only rows whose
                    ' column is True, with NULL read as False.
                    filteredRows = From row In Me.MasterData.AsEnumerable()
                                   Where (Not newItem.IsNotConsumable OrElse (newItem.IsNotConsumable AndAlso row.Field(Of Boolean?)(Fields.ISNOTCONSUMABLE).GetValueOrDefault())) AndAlso
                                         (Not newItem.JobID.HasValue OrElse (newItem.JobID.HasValue AndAlso row.Field(Of Integer?)(Fields.JOBID) = newItem.JobID)) AndAlso
                                         (Not newItem.JobProductItemID.HasValue OrElse (newItem.JobProductItemID.HasValue AndAlso row.Field(Of Integer?)(Fields.JOBPRODUCTITEMID) = newItem.JobProductItemID)) AndAlso
                                         (Not newItem.ProductTypeID.HasValue OrElse (newItem.ProductTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = newItem.ProductTypeID))
                                   Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for JobProductItem", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when no row passes, Clone gives
                ' the same columns with no rows.
                If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                    newItem.MasterData = filteredRows.CopyToDataTable
                Else
                    newItem.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy keeps the columns and all rows in a new table, so the caller does not hold
                ' the cached table itself.
                newItem.MasterData = Me.MasterData.Copy
            End If

            Return newItem
        End Function

    End Class

End Namespace
