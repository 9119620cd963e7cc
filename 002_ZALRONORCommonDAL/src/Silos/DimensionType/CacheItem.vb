' Cache entry type for this silo, adding SQL parameter lists to the shared framework cache item.
Namespace Silos.DimensionType


    Public Class CacheItem : Inherits ZALRONOR.Common.DAL.Framework.CacheItem

#Region "Properties"

        ''' <summary>
        ''' Builds and returns a new empty list on each read.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
            Get
                Dim Params As New List(Of SqlClient.SqlParameter)

                Return Params
            End Get
        End Property

        ''' <summary>
        ''' Copies SQLParameters into a separate list, so it is empty as well.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
            Get
                Dim Params As New List(Of SqlClient.SqlParameter)

                Params.AddRange(SQLParameters)

                Return Params
            End Get
        End Property

#End Region


    End Class

End Namespace
