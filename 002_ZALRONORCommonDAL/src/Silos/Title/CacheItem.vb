' Builds a filtered copy of cached Title data. The IsActive flag is sent to SQL as one Bit
' parameter, and ApplyLinq reuses it to filter the rows already held in MasterData. It copies the
' cache settings from the base item into a new CacheItem and leaves this item's data untouched.
Namespace Silos.Title
Public Class CacheItem
  Inherits ZALRONOR.Common.DAL.Framework.CacheItem

#Region " Constructors "

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal IsActive As Boolean)
    MyBase.New()
    Me.IsActive = IsActive
  End Sub

#End Region

#Region " Properties "

  Public Property IsActive As Boolean

  ''' <summary>
  ''' Each read builds a new list holding one Bit input parameter taken from the current IsActive
  ''' value.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim ParameterList As New List(Of SqlClient.SqlParameter)
      ParameterList.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
      Return ParameterList
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim ParameterList As New List(Of SqlClient.SqlParameter)
      ParameterList.AddRange(SQLParameters)
      Return ParameterList
    End Get
  End Property

#End Region

#Region " Methods "

  ''' <summary>
  ''' The argument, not this item's own flag, decides the filter on the returned item.
  ''' </summary>
  Public Function ApplyLinq(ByVal IsActive As Boolean) As CacheItem
    Dim Result As New CacheItem(Me.IsActive)
    Result.IsActive = IsActive
    Result.CacheItemID = CacheItemID
    Result.CacheExpiryMins = CacheExpiryMins
    Result.ExpiryDateTime = ExpiryDateTime
    Result.ProcName = ProcName
    Result.RootName = RootName

    If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then

      Dim linqResults As IEnumerable(Of DataRow) = Nothing
      Try
        ' With the flag False, every row passes. With it True, only rows whose ISACTIVE column is
        ' True remain.
        linqResults = From row In MasterData
                      Where (Not Result.IsActive OrElse (Result.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))
                      Select row
      Catch ex As System.Exception
        Throw New System.Exception("Linq filtering exception for Title", ex)
      End Try

      ' CopyToDataTable throws on an empty sequence, so an empty match clones the schema and keeps
      ' no rows.
      If Not linqResults Is Nothing AndAlso linqResults.Count > 0 Then
        Result.MasterData = linqResults.CopyToDataTable
      Else
        Result.MasterData = MasterData.Clone
      End If

    Else
      Result.MasterData = MasterData.Copy
    End If

    Return Result
  End Function

#End Region

End Class
End Namespace
