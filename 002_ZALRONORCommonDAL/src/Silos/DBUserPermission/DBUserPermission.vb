' Holds the lookup key for a user-permission cache entry and turns it into stored-procedure
' parameters, next to a module of column-name strings. The key is the user name. Each parameter
' property builds a new list from that key on every read, so a change to UserName shows up in the
' next read.
Namespace Silos.DBUserPermission

    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

#Region " Properties "

        Public Property UserName As [String]

        ''' <summary>
        ''' Builds a new one-element list on every read: a VarChar input parameter named UserName
        ''' that carries the current UserName. How a Nothing UserName is encoded depends on
        ''' ParameterHelper.CreateParameter.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    Helpers.ParameterHelper.CreateParameter("UserName", SqlDbType.VarChar, ParameterDirection.Input, UserName)
                }
            End Get
        End Property

        ''' <summary>
        ''' Copies the parameters from one fresh SQLParameters read into a separate list. With a
        ''' single key, the result holds the same one parameter as SQLParameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim sqlParams As New List(Of SqlClient.SqlParameter)
                sqlParams.AddRange(SQLParameters)
                Return sqlParams
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The parameterless constructor leaves UserName as Nothing. This one sets the key that
        ''' SQLParameters sends.
        ''' </summary>
        Public Sub New(UserName As [String])
            Me.UserName = UserName
        End Sub

#End Region

    End Class
End Namespace
Namespace Silos.DBUserPermission

    ''' <summary>
    '''     Contains all fields names in the database
    ''' </summary>
    Public Module Fields
        ''' <summary>
        ''' Each string equals its member's name. These are Public fields, not constants, so any
        ''' code can reassign them at run time.
        ''' </summary>
        Public DBUSERID As [String] = "DBUSERID"
        Public ISFULLACCESS As [String] = "ISFULLACCESS"
        Public ISNOTACCESSDENIED As [String] = "ISNOTACCESSDENIED"
        Public PERMISSIONTYPEADMINNAME As [String] = "PERMISSIONTYPEADMINNAME"
        Public PERMISSIONTYPEID As [String] = "PERMISSIONTYPEID"
        Public PERMISSIONTYPENAME As [String] = "PERMISSIONTYPENAME"
        Public PROCNAME As [String] = "PROCNAME"
        Public SECURITYGROUPADMINNAME As [String] = "SECURITYGROUPADMINNAME"
        Public SECURITYGROUPID As [String] = "SECURITYGROUPID"
        Public SECURITYGROUPNAME As [String] = "SECURITYGROUPNAME"
        Public SQLROLENAME As [String] = "SQLROLENAME"
        Public USERNAME As [String] = "USERNAME"
        Public USERROLEID As [String] = "USERROLEID"
        Public USERROLENAME As [String] = "USERROLENAME"
    End Module
End Namespace
