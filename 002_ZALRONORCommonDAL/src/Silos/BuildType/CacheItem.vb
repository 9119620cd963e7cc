Imports System.Linq

Namespace Silos.BuildType
  ''' <summary>
  ''' Holds one cached result of usp_GetBuildType and the IsActive value it was fetched with.
  ''' Callers get copies from ApplyLinq, so the cached table is never handed out directly.
  ''' </summary>
  Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Properties "

    ''' <summary> The IsActive value that was supplied to the call to get this collection </summary>
    ''' <remarks>Can be Nothing to indicate both active and inactive results</remarks>
    Public Property IsActive As Boolean

    ''' <summary>
    ''' This list is used for DB proc calls
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        ' A new list is built on every read, so adding to a returned list never changes later
        ' calls.
        Dim _SQLParameters As New List(Of SqlClient.SqlParameter)
        _SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
        Return _SQLParameters
      End Get
    End Property

    ''' <summary>
    ''' This list is used for Linq queries
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim _LinqParameters As New List(Of SqlClient.SqlParameter)
        _LinqParameters.AddRange(SQLParameters)
        Return _LinqParameters
      End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(IsActive As Boolean)
      MyBase.New()
      Me.IsActive = IsActive
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Returns a new item and leaves this cached one untouched. MasterData must already be loaded.
    ''' </summary>
    Public Function ApplyLinq(IsActive As Boolean) As CacheItem

      Dim myItem As New CacheItem(Me.IsActive)

      'an item can be retrieved with IsActive = Nothing
      'but requested later with IsActive = True for eg
      myItem.IsActive = IsActive

      ' Copy template data to the the cache item
      myItem.CacheItemID = CacheItemID
      myItem.CacheExpiryMins = CacheExpiryMins
      myItem.ExpiryDateTime = ExpiryDateTime
      myItem.ProcName = ProcName
      myItem.RootName = RootName
      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

        Dim query As IEnumerable(Of DataRow)
        Try
          ' When IsActive is False every row passes. When it is True only rows whose ISACTIVE
          ' column is True are kept.
          query = From row In MasterData Where _
                  (Not myItem.IsActive OrElse (myItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) _
            Select row
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for BuildType", ex)
        End Try
        ' CopyToDataTable throws on an empty sequence, so Clone is used instead. It keeps the
        ' columns but has no rows.
        If query IsNot Nothing AndAlso query.Count > 0 Then 'the query might have trimmed away all the cached table rows
          myItem.MasterData = query.CopyToDataTable
        Else
          ' make a blank table, linq wiped it all out
          myItem.MasterData = MasterData.Clone
        End If
      Else
        'Return copy of entire template to each cache item
        myItem.MasterData = MasterData.Copy
      End If

      Return myItem
    End Function

#End Region

  End Class
End Namespace
