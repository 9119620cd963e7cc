' Holds the IsActive request value for the Client_SimpleList cache and derives new items from an
' already loaded one. SQLParameters turns IsActive into a single bit parameter, and LinqParameters
' copies that list. ApplyLinq builds a fresh item that keeps this item's cache metadata but gets
' its own filtered or copied MasterData, so the loaded item's table is never handed out directly.
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Client_SimpleList
Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Properties"
    Public Property IsActive As Boolean
#End Region

#Region "Parameters"
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            Return parameters
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get

    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()

    End Sub

    Public Sub New(
                   ByVal IsActive As Boolean
                   )

        MyBase.New()
        Me.IsActive = IsActive
    End Sub
#End Region

#Region "Apply Linq"
    Public Function ApplyLinq(
        ByVal IsActive As Boolean
        ) As CacheItem

        ' The constructor's value is overwritten on the next line, so the result carries the
        ' IsActive passed to ApplyLinq, not this item's.
        Dim cacheItem As New CacheItem(Me.IsActive)
        cacheItem.IsActive = IsActive
        cacheItem.CacheItemID = CacheItemID
        cacheItem.CacheExpiryMins = CacheExpiryMins
        cacheItem.ExpiryDateTime = ExpiryDateTime
        cacheItem.ProcName = ProcName
        cacheItem.RootName = RootName

        'Apply any Linq filtering for in-memory results (nb. MasterData is exposed as a DataTable)  
        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
            Dim filteredRows As IEnumerable(Of DataRow)
            ' Place linq statements on each parameter. A single parameter will force data retrieval from the database 
            Try
                ' With IsActive False every row passes; with True only rows whose ISACTIVE column
                ' is true. Example: asking for True against three rows, two of them active, gives
                ' a two-row table.
                filteredRows = From row In MasterData
                               Where _
                               If(Not cacheItem.IsActive, True, cacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)
                                  )
                               Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Client_SimpleList", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so when nothing matches the code falls
            ' back to Clone, which is an empty table with the same columns.
            If Not filteredRows Is Nothing AndAlso filteredRows.Count > 0 Then
                cacheItem.MasterData = filteredRows.CopyToDataTable
            Else
                cacheItem.MasterData = MasterData.Clone
            End If
        Else
            ' Copy duplicates both schema and rows, so the new item does not share this item's
            ' table.
            cacheItem.MasterData = MasterData.Copy
        End If

        Return cacheItem

    End Function
#End Region


End Class
End Namespace
