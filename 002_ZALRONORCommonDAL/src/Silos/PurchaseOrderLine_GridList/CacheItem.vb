' Carries the one PurchaseOrderID filter of a grid-list request on top of the shared
' Framework.CacheItem, and turns it into the parameter list the grid-list API sends to its stored
' procedure and uses when matching cached items.
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Helpers.ParameterHelper
Imports ZALRONOR.Common.Helpers

Namespace Silos.PurchaseOrderLine_GridList
  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property PurchaseOrderID As Integer?

    ''' <summary>
    ''' Builds a new list on each read, so each command gets its own SqlParameter objects, with one
    ''' parameter whatever the value.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim paramList As New List(Of SqlParameter)
        paramList.Add(CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
        Return paramList
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim paramList As New List(Of SqlParameter)
        paramList.AddRange(SQLParameters)
        Return paramList
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(PurchaseOrderID As Integer?)
      Me.PurchaseOrderID = PurchaseOrderID
    End Sub

  End Class

End Namespace
