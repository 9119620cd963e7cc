' Holds one cached quote-item report read together with the QuoteID that filtered it, and turns
' that value into the procedure's single input parameter. SQLParameters builds a new list on each
' read, and LinqParameters returns another new list copied from it.
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.QuoteItem_Report

Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property QuoteID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim ret As New List(Of SqlClient.SqlParameter)
            ret.Add(ParameterHelper.CreateParameter("QuoteID", SqlDbType.Int, ParameterDirection.Input, QuoteID))
            Return ret
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim ret As New List(Of SqlClient.SqlParameter)
            ret.AddRange(SQLParameters)
            Return ret
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal QuoteID As Integer?)
        Me.QuoteID = QuoteID
    End Sub

End Class

End Namespace
