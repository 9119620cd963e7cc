' Cache entry for QuoteOption reads. Its QuoteID is both the key API.Get matches cached entries on
' and the only input to usp_GetQuoteOption. Everything else the entry carries comes from the base
' CacheItem.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.QuoteOption
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property QuoteID As Integer?

        ''' <summary>
        ''' Builds new SqlParameter objects on every read, so each SqlCommand gets its own. ADO.NET
        ''' rejects a parameter already held by another command's collection.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.Add(ParameterHelper.CreateParameter("QuoteID", SqlDbType.Int, ParameterDirection.Input, QuoteID))
                Return parameters
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property
        'Parameterless constructor is required to serialize to disk
        Public Sub New()
        End Sub

        ''' <summary>
        ''' A QuoteID of Nothing is kept as is and passed on to CreateParameter.
        ''' </summary>
        Public Sub New(QuoteID As Integer?)
            Me.QuoteID = QuoteID
        End Sub
    End Class
End Namespace
