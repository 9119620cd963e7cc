' Extends the framework CacheItem for the pending password-reset read. SQLParameters returns a
' new, empty list on every access, so the procedure is called without parameters. LinqParameters
' copies that list into another new list, and the constructor only calls the base constructor.
Namespace Silos.DBUser_IsAllPasswordResetEmailPending
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

#Region "SQL Parameters"
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                With New List(Of SqlClient.SqlParameter)


                    Return .ToList
                End With
            End Get
        End Property
#End Region

#Region "Linq Parameters"
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                With New List(Of SqlClient.SqlParameter)
                    .AddRange(SQLParameters)

                    Return .ToList
                End With
            End Get
        End Property
#End Region

#Region "Constructor"

        Public Sub New()
            MyBase.New()

        End Sub

#End Region

    End Class

End Namespace
