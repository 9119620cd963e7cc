' Holds the one optional UserRoleSecurityID filter for a cached query and turns it into
' stored-procedure parameters. SQLParameters builds a new single-parameter list on each read, and
' LinqParameters returns a copy of that list.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports System.Data.ParameterDirection

Namespace Silos.DBUserRoleSecurity
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property UserRoleSecurityID As Integer?

    ''' <summary>
    ''' Overloads shadows the base property by name, so code holding a Framework.CacheItem reference
    ''' gets the base version, not this list.
    ''' </summary>
    Public Overloads ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Dim tmp As New List(Of SqlParameter)
            tmp.Add(ParameterHelper.CreateParameter("UserRoleSecurityID", SqlDbType.Int, Input, UserRoleSecurityID))
            Return tmp
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim tmp As New List(Of SqlParameter)
            tmp.AddRange(SQLParameters)
            Return tmp
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal UserRoleSecurityID As Integer?)
        Me.UserRoleSecurityID = UserRoleSecurityID
    End Sub

End Class
End Namespace
