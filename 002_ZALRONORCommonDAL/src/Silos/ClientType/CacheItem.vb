' Holds one cached usp_GetClientType result, keyed by IsActive. SQLParameters builds a new list
' each time it is read, holding the single IsActive bit parameter, and LinqParameters copies that
' list. ApplyLinq reads the MasterData of an already loaded item and returns a new CacheItem for a
' requested IsActive value. The new item carries this item's cache metadata but holds its own
' table of the filtered rows.
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.ClientType

  ''' <summary>
  ''' One cached result of usp_GetClientType, keyed by the IsActive filter it was loaded with.
  ''' </summary>
  Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem

    Public Property IsActive As Boolean

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim params As New List(Of SqlClient.SqlParameter)
        params.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
        Return params
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim params As New List(Of SqlClient.SqlParameter)
        params.AddRange(SQLParameters)
        Return params
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(IsActive As Boolean)
      Me.IsActive = IsActive
    End Sub

    ''' <summary>
    ''' With IsActive False every row is kept; with True only rows whose ISACTIVE column is true.
    ''' For example, with 3 rows of which 2 are active, ApplyLinq(True) gives 2 rows and
    ''' ApplyLinq(False) gives 3.
    ''' </summary>
    Public Function ApplyLinq(IsActive As Boolean) As CacheItem

      Dim safeLinqResult As New CacheItem(Me.IsActive)
      safeLinqResult.IsActive = IsActive
      safeLinqResult.CacheItemID = Me.CacheItemID
      safeLinqResult.CacheExpiryMins = Me.CacheExpiryMins
      safeLinqResult.ExpiryDateTime = Me.ExpiryDateTime
      safeLinqResult.ProcName = Me.ProcName
      safeLinqResult.RootName = Me.RootName

      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

        Dim masterResult As IEnumerable(Of DataRow)

        Try

          masterResult = From row In Me.MasterData
                         Where safeLinqResult.IsActive = False OrElse (safeLinqResult.IsActive = True AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))
                         Select row

        Catch ex As Exception
          Throw New Exception("Linq filtering exception for ClientType", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so when no row matches, Clone supplies a
        ' table with the same columns and no rows.
        If masterResult IsNot Nothing AndAlso masterResult.Count > 0 Then
          safeLinqResult.MasterData = masterResult.CopyToDataTable
        Else
          safeLinqResult.MasterData = Me.MasterData.Clone
        End If

      Else

        ' Copy gives a separate table with both schema and rows, so changes to the result do not
        ' reach this item's MasterData.
        safeLinqResult.MasterData = Me.MasterData.Copy

      End If

      Return safeLinqResult

    End Function

  End Class

End Namespace
