Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.SupplierType
''' <summary>
''' Cache entry for the supplier type list, keyed by the IsActive flag it was loaded with.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Overloads Property IsActive As Boolean

    ''' <summary>
    ''' Builds a new list on every read, so each caller can add the parameters to its own command.
    ''' </summary>
    Public Overloads ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim sqlParams As New List(Of SqlParameter) From {
            ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive)
            }
            Return sqlParams
        End Get
    End Property

    ''' <summary>
    ''' Always holds the IsActive parameter, so its count is always 1.
    ''' </summary>
    Public Overloads ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim sqlParams As New List(Of SqlParameter)
            sqlParams.AddRange(SQLParameters)
            Return sqlParams
        End Get
    End Property

    Public Sub New()
        'required defined constructor
    End Sub

    ''' <summary>
    ''' If pass is valid then use it to build the cache
    ''' </summary>
    ''' <param name="IsActive"></param>
    ''' <remarks></remarks>
    Sub New(IsActive As Boolean)
        Me.IsActive = IsActive
    End Sub

    ''' <summary>
    ''' Returns a new item that carries the requested flag and a row set of its own. Flag False
    ''' keeps every row; True keeps rows whose ISACTIVE field is True.
    ''' </summary>
    Public Shadows Function ApplyLinq(IsActive As Boolean) As CacheItem
        'Note some fields should be set for every use
        'Additional Linq - if there are parameters that can be used to filter the data
        Dim result As New CacheItem(Me.IsActive) With {
            .IsActive = IsActive,
            .CacheItemID = Me.CacheItemID,
            .CacheExpiryMins = Me.CacheExpiryMins,
            .ExpiryDateTime = Me.ExpiryDateTime,
            .ProcName = Me.ProcName,
            .RootName = Me.RootName
        }
        'Apply linq filtering
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim filtered As IEnumerable(Of DataRow)
            Try
                filtered = From row In MasterData
                           Where (
                            (Not result.IsActive) OrElse
                            (result.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))
                           )
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for SupplierType", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so no matches gives an empty table with
            ' the same schema.
            If filtered IsNot Nothing AndAlso filtered.Count > 0 Then
                result.MasterData = filtered.CopyToDataTable
            Else
                result.MasterData = MasterData.Clone()
            End If
        Else
            'Either Cache does not match Linq to MasterData
            result.MasterData = MasterData.Copy
        End If
        Return result
    End Function

End Class
End Namespace
