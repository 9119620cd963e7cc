' Cache entry for the location list. It adds an IsActive flag to the framework CacheItem, turns
' that flag into the stored procedure's bit parameter, and derives filtered copies for callers.
' API fills MasterData once per entry, and ApplyLinq then builds a separate item for each request.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.Location_List
  Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem

    Public Property IsActive As Boolean

    ''' <summary>
    ''' Rebuilt on each read, it holds one Bit input named IsActive.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim tmp As New List(Of SqlParameter)
        tmp.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
        Return tmp
      End Get
    End Property

    ''' <summary>
    ''' Mirrors SQLParameters, so it always has one entry and ApplyLinq always takes the filtering
    ''' branch.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim tmp As New List(Of SqlParameter)
        tmp.AddRange(SQLParameters)
        Return tmp
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(IsActive As Boolean)
      Me.IsActive = IsActive
    End Sub

    Public Function ApplyLinq(IsActive As Boolean) As ZALRONOR.Common.DAL.Silos.Location_List.CacheItem

      Dim newCacheItem As New ZALRONOR.Common.DAL.Silos.Location_List.CacheItem(Me.IsActive)
      ' This overwrites the value passed to the constructor, so the result carries the requested
      ' flag.
      newCacheItem.IsActive = IsActive

      newCacheItem.CacheItemID = CacheItemID
      newCacheItem.CacheExpiryMins = CacheExpiryMins
      newCacheItem.ExpiryDateTime = ExpiryDateTime
      newCacheItem.ProcName = ProcName
      newCacheItem.RootName = RootName

      If (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then
        Dim filteredRows As IEnumerable(Of DataRow)
        Try
          ' False lets every row through, and True keeps only rows whose ISACTIVE column is True.
          ' Example: with 5 rows of which 3 are active, True gives 3 and False gives 5. The query
          ' is deferred and runs when Count enumerates it.
          filteredRows = From row In MasterData
                         Where
                           (Not newCacheItem.IsActive OrElse (newCacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))
                         Select row
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for Location_List", ex)
        End Try
        If (filteredRows IsNot Nothing AndAlso filteredRows.Count > 0) Then
          newCacheItem.MasterData = filteredRows.CopyToDataTable
        Else
          ' CopyToDataTable throws on an empty sequence, so an empty Clone with the same columns
          ' is used instead.
          newCacheItem.MasterData = MasterData.Clone
        End If

      Else
        ' Copy duplicates schema and rows, so the cached table is not shared.
        newCacheItem.MasterData = MasterData.Copy
      End If

      Return newCacheItem

    End Function

  End Class
End Namespace
