' Carries the two optional filters, SecurityGroupID and UserRoleID, that the API matches cached
' entries on and sends to the full-access stored procedure. SQLParameters builds a new
' two-parameter list on each read, and LinqParameters copies it.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports System.Data.ParameterDirection

Namespace Silos.DBUserRoleSecurity_IsFullAccess
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property SecurityGroupID As Integer?
    Public Property UserRoleID As Integer?

    Public Overloads ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Dim tmp As New List(Of SqlParameter)
            ' Parameters are added in property order, and either value may be Nothing.
            tmp.Add(ParameterHelper.CreateParameter("SecurityGroupID", SqlDbType.Int, Input, SecurityGroupID))
            tmp.Add(ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, Input, UserRoleID))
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

    ''' <summary>
    ''' The API's Get uses this constructor, so both keys are set before any cache lookup.
    ''' </summary>
    Public Sub New(ByVal SecurityGroupID As Integer?, ByVal UserRoleID As Integer?)
        Me.SecurityGroupID = SecurityGroupID
        Me.UserRoleID = UserRoleID
    End Sub

End Class
End Namespace
