' Holds one cached result of the permissions procedure together with the UserRoleID it was fetched
' for, and builds the procedure's single parameter from that ID. ApplyLinq turns a cached entry
' into the copy handed to callers. It keeps the entry's ID, expiry, procedure and root names, and
' filters the rows down to the requested role.
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Permissions

Public Class CacheExpiry
End Class

Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem
#Region "Properties"
    Public Property UserRoleID As Integer?
    ''' <summary>
    ''' Builds a new list on each read, so a later change to UserRoleID changes the parameter that
    ''' is sent.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Dim Params = New List(Of SqlParameter)
            Params.Add(ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, UserRoleID))
            Return Params
        End Get
    End Property
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim Params = New List(Of SqlParameter)
            Params.AddRange(SQLParameters)
            Return Params
        End Get
    End Property
#End Region

#Region "New"
    Public Sub New()
    End Sub
    Public Sub New(UserRoleID? As Integer)
        Me.UserRoleID = UserRoleID
    End Sub
#End Region

#Region "ApplyLinq"
    ''' <summary>
    ''' Leaves this entry unchanged, because every branch gives the result a new table: the matching
    ''' rows, an empty clone with the same columns, or a full copy. Other base properties, such as
    ''' IsMaxRows, are not carried over.
    ''' </summary>
    Public Function ApplyLinq(UserRoleID? As Integer) As CacheItem
        Dim linqItem = New CacheItem(Me.UserRoleID)
        linqItem.UserRoleID = UserRoleID
        linqItem.CacheItemID = Me.CacheItemID
        linqItem.CacheExpiryMins = Me.CacheExpiryMins
        linqItem.ExpiryDateTime = Me.ExpiryDateTime
        linqItem.ProcName = Me.ProcName
        linqItem.RootName = Me.RootName
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim res As IEnumerable(Of DataRow)
            Try
                ' With no requested role every row is kept; otherwise only rows whose USERROLEID
                ' equals it are kept. For example, role 7 keeps two of three rows held for roles
                ' 3, 7 and 7.
                res = From row In MasterData.AsEnumerable() Where Not linqItem.UserRoleID.HasValue OrElse (linqItem.UserRoleID.HasValue AndAlso row.Field(Of Integer?)(Fields.USERROLEID) = linqItem.UserRoleID) Select row
            Catch ex As Exception

                Throw New Exception("Linq filtering exception for Permissions", ex)
            End Try
            If res IsNot Nothing AndAlso res.Count > 0 Then
                linqItem.MasterData = res.CopyToDataTable()
            Else
                ' When no row matches, the caller gets an empty table that still has the cached
                ' columns.
                linqItem.MasterData = MasterData.Clone()
            End If
        Else
            linqItem.MasterData = MasterData.Copy()
        End If
        Return linqItem
    End Function
#End Region
End Class

End Namespace
