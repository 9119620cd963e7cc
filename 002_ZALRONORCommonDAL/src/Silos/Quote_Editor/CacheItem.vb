' Describes one cached Quote_Editor result. It extends the framework cache item with a nullable
' QuoteID and turns that value into the stored procedure's parameters.
Imports System.Data
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common

Namespace Silos.Quote_Editor
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property QuoteID As Integer?

    ''' <summary>
    ''' Builds a new list on each read, holding one input Int parameter named QuoteID, which may be
    ''' null.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.Add(Helpers.ParameterHelper.CreateParameter("QuoteID", SqlDbType.Int, ParameterDirection.Input, QuoteID))
            Return params
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(QuoteID As Integer?)
        Me.QuoteID = QuoteID
    End Sub

End Class
End Namespace
