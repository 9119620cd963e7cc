' Holds one cached manufacturer result set along with its single IsActive filter, and supplies
' that filter as a stored-procedure parameter. ApplyLinq builds a new entry from an existing one
' in memory without a database call. It copies the identity and expiry metadata, then narrows
' MasterData by the ISACTIVE column when the requested flag is True.
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Manufacturer
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Properties "
    Public Property IsActive As Boolean

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim p = New List(Of SqlClient.SqlParameter)
            ' The parameter name and bit type must match what the stored procedure expects, since
            ' the flag is sent as a plain input.
            p.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))

            Return p
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim p = New List(Of SqlClient.SqlParameter)
            p.AddRange(SQLParameters)

            Return p
        End Get
    End Property

#End Region

#Region " Class Methods "
    Public Sub New()
    End Sub

    Public Sub New(IsActive As Boolean)
        Me.IsActive = IsActive
    End Sub

    Public Function ApplyLinq(IsActive As Boolean) As CacheItem
        ' The constructor argument is overwritten on the next line, so the copy filters by the
        ' method argument and not by this item's flag.
        Dim c As New CacheItem(Me.IsActive)
        c.IsActive = IsActive
        c.CacheItemID = CacheItemID
        c.CacheExpiryMins = CacheExpiryMins
        c.ExpiryDateTime = ExpiryDateTime
        c.ProcName = ProcName
        c.RootName = RootName

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)

            Try
                ' With IsActive False every row passes, and with True only rows whose ISACTIVE
                ' field is True remain. The query is deferred and is evaluated when rows is
                ' counted below.
                rows = From row In MasterData.AsEnumerable
                       Where (
                           Not c.IsActive OrElse (
                            c.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)
                            )
                        )
                       Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Manufacturer", ex)
            End Try

            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                ' CopyToDataTable throws on an empty sequence, so it is only reached when at least
                ' one row matched.
                c.MasterData = rows.CopyToDataTable
            Else
                ' Clone copies the schema but no rows, which yields an empty table with the same
                ' columns.
                c.MasterData = MasterData.Clone
            End If
        Else
            ' Copy duplicates both the schema and the rows, so the new entry never shares a table
            ' with this one.
            c.MasterData = MasterData.Copy
        End If

        Return c
    End Function

#End Region

End Class
End Namespace
