Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Client
    ''' <summary>
    ''' One cached result of usp_GetClient, keyed by the ClientID it was loaded with.
    ''' </summary>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property ClientID As Integer?

        ''' <summary>
        ''' Built fresh on each read, since one SqlParameter cannot belong to two commands.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ClientID As Integer?)
            Me.ClientID = ClientID
        End Sub

    End Class
End Namespace
