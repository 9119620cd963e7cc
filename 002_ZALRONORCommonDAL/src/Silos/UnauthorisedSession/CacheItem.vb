Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.UnauthorisedSession
    ''' <summary>
    ''' Adds parameter lists to the framework cache item but no filter. API.Get hands this item back
    ''' unchanged.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' The stored procedure takes no parameters. Each read returns a new empty list.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)

                Return params
            End Get
        End Property

        ''' <summary>
        ''' Holds the same entries as SQLParameters in a new list. Nothing is added for filtering.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)

                params.AddRange(SQLParameters)

                Return params
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Column names of the stored procedure's result table.
    ''' </summary>
    Public Module Fields
        Public APPNAME As String = "APPNAME"
        Public DBUSERID As String = "DBUSERID"
        Public DISPLAYNAME As String = "DISPLAYNAME"
        Public EMAILADDRESS As String = "EMAILADDRESS"
        Public LOGINNAME As String = "LOGINNAME"
        Public MACHINENAME As String = "MACHINENAME"
        Public USERNAME As String = "USERNAME"
        Public LOGINDATETIME As String = "LOGINDATETIME"
        Public PROCESSID As String = "PROCESSID"
        Public SQLSESSIONID As String = "SQLSESSIONID"
    End Module

End Namespace
