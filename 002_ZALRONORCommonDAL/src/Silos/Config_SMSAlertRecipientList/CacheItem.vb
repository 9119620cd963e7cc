' Extends the base cache item with parameter lists for the SMS recipient fetch.
Namespace Silos.Config_SMSAlertRecipientList

  Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    ''' <summary>
    ''' Each call builds a new empty list, so the procedure gets no parameters and LinqParameters is
    ''' empty too.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim res As New List(Of SqlClient.SqlParameter)
        Return res
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim res As New List(Of SqlClient.SqlParameter)
        res.AddRange(SQLParameters)
        Return res
      End Get
    End Property

  End Class

End Namespace
