' Cache entry for QuoteStatus reads. usp_GetQuoteStatus takes no inputs, so API.Get treats the
' newest unexpired entry as a hit.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.QuoteStatus
    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' Always empty because the lookup has no filters, yet Get still adds this list to its
        ''' command.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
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
    End Class
End Namespace
