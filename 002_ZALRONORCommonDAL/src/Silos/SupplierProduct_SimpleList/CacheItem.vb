' Holds one cached supplier product simple list: the three filter values that key the entry, their
' SQL parameters and the cached table inherited from the framework item. The API's Get matches
' requests against IsActive, ProductTypeID and SupplierID, and sends SQLParameters to the
' procedure. ApplyLinq copies the cache metadata into a new item and filters the rows by the
' caller's IsActive flag, leaving the cached table unchanged.
Imports System.ComponentModel
Imports ZALRONOR.Common.DAL.Framework
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Helpers.ParameterHelper

Namespace Silos.SupplierProduct_SimpleList
Public Class CacheItem
  Inherits Framework.CacheItem

  Public Property IsActive As Boolean
  Public Property ProductTypeID As Integer?
  Public Property SupplierID As Integer?
  ''' <summary>
  ''' A new list is built on every read, always with three parameters in the order IsActive,
  ''' ProductTypeID, SupplierID.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Dim params As New List(Of SqlParameter)
      params.Add(CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
      params.Add(CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
      params.Add(CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))

      Return params
    End Get
  End Property
  ''' <summary>
  ''' This holds the same three parameters as SQLParameters, so its count is always three.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim params As New List(Of SqlParameter)
      params.AddRange(SQLParameters)
      Return params
    End Get
  End Property


  Public Sub New()
  End Sub
  Public Sub New(ByVal IsActive As Boolean, ByVal ProductTypeID? As Integer, ByVal SupplierID? As Integer)
    Me.IsActive = IsActive
    Me.ProductTypeID = ProductTypeID
    Me.SupplierID = SupplierID
  End Sub

  ''' <summary>
  ''' The result is built from the cached IsActive and then set to the requested one. With False
  ''' every row is kept. With True only rows whose ISACTIVE column is True are kept; for example, 7
  ''' active rows out of 10 give a 7-row table.
  ''' </summary>
  Public Function ApplyLinq(ByVal IsActive As Boolean) As CacheItem
    Dim result As New CacheItem(Me.IsActive, ProductTypeID, SupplierID)
    result.IsActive = IsActive
    result.CacheItemID = CacheItemID
    result.CacheExpiryMins = CacheExpiryMins
    result.ExpiryDateTime = ExpiryDateTime
    result.ProcName = ProcName
    result.RootName = RootName

    If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
      Dim rows As IEnumerable(Of DataRow)
      Try
        rows = From row As DataRow In Me.MasterData
               Where
                 (Not result.IsActive OrElse (result.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))
               Select row
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for SupplierProduct_SimpleList", ex)
      End Try
      If rows IsNot Nothing AndAlso rows.Count > 0 Then
        result.MasterData = rows.CopyToDataTable
      Else
        ' When no row passes the filter, Clone returns the same columns with no rows.
        result.MasterData = Me.MasterData.Clone
      End If
    Else
      result.MasterData = Me.MasterData.Copy()
    End If

    Return result
  End Function


End Class
End Namespace
