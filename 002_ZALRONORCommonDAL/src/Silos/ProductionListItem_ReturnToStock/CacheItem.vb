' Holds a cached return-to-stock item list together with its three query inputs, and derives
' narrower copies filtered by product type from data already loaded. SQLParameters turns the
' inputs into stored-procedure parameters. ApplyLinq builds a new item that keeps the source's
' cache ID, expiry and procedure names but holds only the matching rows.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq

Namespace Silos.ProductionListItem_ReturnToStock
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property DBSearchText As String
        Public Property ProductionListID As Integer?
        Public Property ProductTypeID As Integer?

        ''' <summary>
        ''' Builds a new list on every read, in a fixed order: search text, production list, then
        ''' product type, all as input parameters.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)

                result.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText))
                result.Add(ParameterHelper.CreateParameter("ProductionListID", SqlDbType.Int, ParameterDirection.Input, Me.ProductionListID))
                result.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ProductTypeID))

                Return result
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                result.AddRange(Me.SQLParameters)
                Return result
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(DBSearchText As String, ProductionListID As Integer?, ProductTypeID As Integer?)
            Me.DBSearchText = DBSearchText
            Me.ProductionListID = ProductionListID
            Me.ProductTypeID = ProductTypeID
        End Sub

        ''' <summary>
        ''' Shadows the base method, so it is reached only through a reference typed as this class.
        ''' The argument replaces the copied ProductTypeID before filtering.
        ''' </summary>
        Public Shadows Function ApplyLinq(ProductTypeID As Integer?) As CacheItem
            Dim result As CacheItem = New CacheItem(Me.DBSearchText, Me.ProductionListID, Me.ProductTypeID)
            result.ProductTypeID = ProductTypeID
            result.CacheItemID = Me.CacheItemID
            result.CacheExpiryMins = Me.CacheExpiryMins
            result.ExpiryDateTime = Me.ExpiryDateTime
            result.ProcName = Me.ProcName
            result.RootName = Me.RootName
            ' SQLParameters always yields three entries, so this test holds and the filtering
            ' branch is the one taken.
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim data As IEnumerable(Of DataRow)
                Try
                    ' A Nothing ProductTypeID keeps every row. Otherwise only rows with an equal
                    ' PRODUCTTYPEID are kept: a filter of 3 over rows typed 3, 5 and 3 leaves two
                    ' rows.
                    data = From row In Me.MasterData
                           Where Not result.ProductTypeID.HasValue OrElse (result.ProductTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = result.ProductTypeID)
                           Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for ProductionListItem_ReturnToStock", ex)
                End Try
                If data IsNot Nothing AndAlso data.Count > 0 Then
                    result.MasterData = data.CopyToDataTable
                Else
                    ' Clone gives an empty table with the same columns, because CopyToDataTable
                    ' cannot build a table from zero rows.
                    result.MasterData = Me.MasterData.Clone
                End If
            Else
                result.MasterData = Me.MasterData.Copy()
            End If
            Return result
        End Function

    End Class
End Namespace
