' Holds one stock-take list result together with the four filter values it was loaded with, and
' turns those values into stored-procedure parameters. It also derives per-request copies from the
' cached table. API loads MasterData using SQLParameters, then calls ApplyLinq with the caller's
' filters to get a separate item with only the matching rows.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.StockTake_List
    Public Class CacheExpiry
    End Class
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property DateFrom As System.Nullable(Of Date)
        Public Property DateTo As System.Nullable(Of Date)
        Public Property IsUnconfirmed As Boolean
        Public Property LocationID As System.Nullable(Of Integer)

        ''' <summary>
        ''' Rebuilt on each read, so it reflects the property values at that moment.
        ''' </summary>
        Overloads Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get

                Dim result As New List(Of SqlParameter)
                result.Add(ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom))
                result.Add(ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo))
                result.Add(ParameterHelper.CreateParameter("IsUnconfirmed", SqlDbType.Bit, ParameterDirection.Input, IsUnconfirmed))
                result.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))

                Return result

            End Get
        End Property

        ''' <summary>
        ''' Holds the same four parameters as SQLParameters, so its count is always four.
        ''' </summary>
        Overloads Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get

                Dim result As New List(Of SqlParameter)

                result.AddRange(SQLParameters)

                Return result

            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(
            ByVal DateFrom As System.Nullable(Of Date),
            ByVal DateTo As System.Nullable(Of Date),
            ByVal IsUnconfirmed As Boolean,
            ByVal LocationID As System.Nullable(Of Integer)
)

            Me.DateFrom = DateFrom
            Me.DateTo = DateTo
            Me.IsUnconfirmed = IsUnconfirmed
            Me.LocationID = LocationID

        End Sub

        ''' <summary>
        ''' The clone keeps this entry's dates, ids, expiry and procedure names but takes the
        ''' requested IsUnconfirmed and LocationID, so its filter fields describe the rows it will
        ''' hold.
        ''' </summary>
        Public Function ApplyLinq(
            ByVal IsUnconfirmed As Boolean,
            ByVal LocationID As System.Nullable(Of Integer)
) As CacheItem
            Dim clonedItem As New CacheItem(DateFrom, DateTo, Me.IsUnconfirmed, Me.LocationID)
            clonedItem.IsUnconfirmed = IsUnconfirmed
            clonedItem.LocationID = LocationID
            clonedItem.CacheItemID = CacheItemID
            clonedItem.CacheExpiryMins = CacheExpiryMins
            clonedItem.ExpiryDateTime = ExpiryDateTime
            clonedItem.ProcName = ProcName
            clonedItem.RootName = RootName

            If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then

                Dim filteredRows As IEnumerable(Of DataRow)

                Try
                    ' An IsUnconfirmed of True keeps only rows whose ISUNCONFIRMED column is True.
                    ' A LocationID keeps only rows whose LOCATIONID equals it, so rows with a null
                    ' LOCATIONID drop out. False and Nothing keep every row.
                    filteredRows = From row In MasterData.AsEnumerable
                                   Where (Not clonedItem.IsUnconfirmed OrElse (clonedItem.IsUnconfirmed AndAlso row.Field(Of Boolean)(Fields.ISUNCONFIRMED))) AndAlso
                                         (Not clonedItem.LocationID.HasValue OrElse (clonedItem.LocationID.HasValue AndAlso row.Field(Of Integer?)(Fields.LOCATIONID) = clonedItem.LocationID))
                                   Select row
                Catch lex As Exception
                    Throw New Exception("Linq filtering exception for StockTake_List", lex)
                End Try

                ' CopyToDataTable cannot build a table from zero rows, so an empty result falls
                ' back to Clone, which gives an empty table with the same columns.
                If Not filteredRows Is Nothing AndAlso filteredRows.Count > 0 Then
                    clonedItem.MasterData = filteredRows.CopyToDataTable
                Else
                    clonedItem.MasterData = MasterData.Clone
                End If

            Else

                clonedItem.MasterData = MasterData.Copy
            End If

            Return clonedItem

        End Function

    End Class
End Namespace
