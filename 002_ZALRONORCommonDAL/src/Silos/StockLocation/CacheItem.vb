' Describes one cached stock location query by its IsActive and LocationID filter, and narrows an
' already loaded table in memory instead of loading it again. The two filter values become SQL
' parameters. ApplyLinq copies the cache metadata into a new item whose rows are the matching
' subset of MasterData.
Imports System.Data.SqlClient

Namespace Silos.StockLocation
Public Class CacheItem : Inherits ZALRONOR.Common.DAL.Framework.CacheItem

#Region "Props/Params"

    Property IsActive As Boolean
    Property LocationID As Integer?

    ''' <summary>
    ''' Builds a new list on each read, and a null LocationID is passed to CreateParameter
    ''' unchanged.
    ''' </summary>
    Public Overloads ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim l As List(Of SqlParameter) = New List(Of SqlParameter)

            l.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive))
            l.Add(Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, Me.LocationID))

            Return l
        End Get
    End Property

    Public Overloads ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim l As New List(Of SqlParameter)
            l.AddRange(SQLParameters)
            Return l
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New()

    End Sub

    Sub New(IsActive As Boolean, LocationID As Integer?)

        Me.IsActive = IsActive
        Me.LocationID = LocationID

    End Sub
#End Region

#Region "LinqFilter/Clear"

    Public Function ApplyLinq(IsActive As Boolean, LocationID As Integer?) As CacheItem

        ' The arguments at once replace the values given to the constructor, so the result filters
        ' by what the caller passed and not by this item's own settings.
        Dim rVal As New CacheItem(Me.IsActive, Me.LocationID)
        rVal.IsActive = IsActive
        rVal.LocationID = LocationID
        rVal.CacheItemID = Me.CacheItemID
        rVal.CacheExpiryMins = Me.CacheExpiryMins
        rVal.ExpiryDateTime = Me.ExpiryDateTime
        rVal.ProcName = Me.ProcName
        rVal.RootName = Me.RootName

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

            Dim rows As IEnumerable(Of DataRow)
            Try
                ' For example, ApplyLinq(False, 5) keeps rows whose LOCATIONID is 5, active or
                ' not, and ApplyLinq(True, Nothing) keeps only active rows at any location.
                rows = From row In MasterData
                           Where If(rVal.IsActive, row.Field(Of Boolean)(Fields.ISACTIVE) = True, 1 = 1) _
                           AndAlso If(rVal.LocationID Is Nothing, (1 = 1), If(rVal.LocationID IsNot Nothing, row.Field(Of Integer?)(Fields.LOCATIONID) = rVal.LocationID, (1 = 0)))
                           Select row

            Catch ex As Exception
                Throw New Exception("Linq filtering exception for StockLocation", ex)

            End Try

            ' The query runs lazily when Count is read here, and CopyToDataTable throws on an
            ' empty sequence, so when nothing matches the result is an empty clone with the same
            ' columns.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                rVal.MasterData = rows.CopyToDataTable
            Else
                rVal.MasterData = Me.MasterData.Clone
            End If

        Else
            rVal.MasterData = Me.MasterData.Copy
        End If

        Return rVal

    End Function

#End Region

End Class
End Namespace
