Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Quote
    ''' <summary>
    ''' One cached result of usp_GetQuote, keyed by the QuoteID it was loaded with.
    ''' </summary>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property QuoteID As Integer?

        ''' <summary>
        ''' Built fresh on each read, since one SqlParameter cannot belong to two commands.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("QuoteID", SqlDbType.Int, ParameterDirection.Input, QuoteID))
                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(QuoteID As Integer?)
            Me.QuoteID = QuoteID
        End Sub

    End Class
End Namespace
