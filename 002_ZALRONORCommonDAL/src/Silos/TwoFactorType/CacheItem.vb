' Extends the framework cache item with the parameter lists for the two-factor type procedure.
' Both properties build new lists on each read, and since the procedure takes no parameters, both
' lists are always empty.
Imports System.Data.SqlClient

Namespace Silos.TwoFactorType

    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

#Region "Public Methods"
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                'This is just data so no parameters
                Return result
            End Get
        End Property

        ''' <summary>
        ''' The result is a separate new list copied from SQLParameters, so changing it leaves
        ''' SQLParameters unaffected.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                result.AddRange(SQLParameters)
                Return result
            End Get
        End Property

#End Region

    End Class

End Namespace
