' Holds one cached simple client-list result and the IsActive flag it was fetched with. The API
' sends SQLParameters to the procedure. ApplyLinq builds each caller's copy by filtering the
' cached rows on the ISACTIVE column named in Fields.
Imports ZALRONOR.Common.DAL.Framework
Imports System.Data.SqlClient

Namespace Silos.Client_SimpleList
    Public Class CacheItem
        Inherits CacheItemBase

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Records the requested flag, which the API compares against that of cached entries.
        ''' </summary>
        Public Sub New(ByVal IsActive As Boolean)
            Me.IsActive = IsActive
        End Sub

        Public Property IsActive As Boolean

        ''' <summary>
        ''' IsActive is sent to the procedure as a bit (merged from CacheItem.2.vb).
        ''' </summary>
        Public Overrides ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
                parameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Holds the single IsActive parameter, so its count is always 1 and ApplyLinq always takes
        ''' its filtering branch.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
                parameters.AddRange(Me.SQLParameters)
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Returns a new item with the caller's flag and this entry's id, expiry and procedure
        ''' data; its rows come from this entry's MasterData, which is only read. Example: an entry
        ''' cached with False and a request for True yield just the active rows.
        ''' </summary>
        Public Function ApplyLinq(ByVal IsActive As Boolean) As CacheItem
            Dim LResult As CacheItem = New CacheItem(Me.IsActive)
            LResult.IsActive = IsActive
            LResult.CacheItemID = Me.CacheItemID
            LResult.CacheExpiryMins = Me.CacheExpiryMins
            LResult.ExpiryDateTime = Me.ExpiryDateTime
            LResult.ProcName = Me.ProcName
            LResult.RootName = Me.RootName

            ' Filtering merged from CacheItem.2.vb: False lets every row through; True keeps only
            ' rows whose ISACTIVE column is true.
            If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
                Dim filteredRows As IEnumerable(Of DataRow)
                Try
                    filteredRows = From row In MasterData
                                   Where If(Not LResult.IsActive, True, LResult.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))
                                   Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for Client_SimpleList", ex)
                End Try
                If Not filteredRows Is Nothing AndAlso filteredRows.Count > 0 Then
                    LResult.MasterData = filteredRows.CopyToDataTable
                Else
                    ' CopyToDataTable throws on an empty sequence, so an empty result uses Clone.
                    LResult.MasterData = MasterData.Clone
                End If
            Else
                LResult.MasterData = MasterData.Copy
            End If

            Return LResult
        End Function
    End Class
End Namespace
