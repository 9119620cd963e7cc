Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace Silos.RemoteServer

''' <summary>
''' A cached result for one (RemoteServerID, ServerTypeID) key. A Nothing ID means the rows were
''' loaded without filtering on that column.
''' </summary>
Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem

    Public Property RemoteServerID As Integer?
    Public Property ServerTypeID As Integer?

    ''' <summary>
    ''' This builds new SqlParameter objects on each read, because a parameter can be attached to
    ''' only one command's collection.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim lp_SQLParameters As New List(Of SqlParameter)
            lp_SQLParameters.Add(ParameterHelper.CreateParameter("RemoteServerID", SqlDbType.Int, ParameterDirection.Input, RemoteServerID))
            lp_SQLParameters.Add(ParameterHelper.CreateParameter("ServerTypeID", SqlDbType.Int, ParameterDirection.Input, ServerTypeID))

            Return lp_SQLParameters
        End Get
    End Property

    ''' <summary>
    ''' This always holds the two key parameters, so ApplyLinq always takes its filtering branch.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim lp_Params As New List(Of SqlParameter)
            lp_Params.AddRange(SQLParameters)
            Return lp_Params
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(RemoteServerID? As Integer, ServerTypeID? As Integer)
        Me.RemoteServerID = RemoteServerID
        Me.ServerTypeID = ServerTypeID
    End Sub

    ''' <summary>
    ''' Applies Linq to the MasterData stored in the CacheItem and returns a new CacheItem with the correct subset.
    ''' </summary>
    ''' <returns>CacheItem</returns>
    Public Function ApplyLinq(RemoteServerID? As Integer, ServerTypeID? As Integer) As CacheItem
        ' The copy takes the caller's IDs rather than the cached key, so the returned item
        ' describes the request while the cache keeps its broader entry. Metadata is copied here,
        ' and MasterData is replaced below.
        Dim newCacheItemToReturn As New CacheItem(Me.RemoteServerID, Me.ServerTypeID)
        newCacheItemToReturn.RemoteServerID = RemoteServerID
        newCacheItemToReturn.ServerTypeID = ServerTypeID
        newCacheItemToReturn.CacheItemID = CacheItemID
        newCacheItemToReturn.CacheExpiryMins = CacheExpiryMins
        newCacheItemToReturn.ExpiryDateTime = ExpiryDateTime
        newCacheItemToReturn.ProcName = ProcName
        newCacheItemToReturn.RootName = RootName


        ' If the CacheItem contains Linq Parameters, attempt to apply the Linq to the MasterData here
        ' and store the IEnumerable(Of DataRow) subset of rows in the DT
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)

            Try
                ' A Nothing filter value matches every row; a given value keeps only rows whose
                ' column equals it.
                rows = MasterData.AsEnumerable.Where(Function(row) _
                                              If(newCacheItemToReturn.RemoteServerID.HasValue, newCacheItemToReturn.RemoteServerID.HasValue AndAlso
                                                      row.Field(Of Integer?)(Fields.REMOTESERVERID) = newCacheItemToReturn.RemoteServerID, True) AndAlso
                                              If(newCacheItemToReturn.ServerTypeID.HasValue, newCacheItemToReturn.ServerTypeID.HasValue AndAlso
                                                      row.Field(Of Integer?)(Fields.SERVERTYPEID) = newCacheItemToReturn.ServerTypeID, True)) _
                                          .Select(Function(row) row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for RemoteServer", ex)
            End Try

            'We've applied Linq so now lets store whether data has been returned in the object
            'Because the query is filtering itself, we don't need a cut off - whatever data is returned fits the criteria.
            'We should not store rows with null data.
            newCacheItemToReturn.MasterData = If(rows IsNot Nothing AndAlso rows.Count > 0, rows.CopyToDataTable(), MasterData.Clone)
        Else
            newCacheItemToReturn.MasterData = MasterData.Copy
        End If

        Return newCacheItemToReturn
    End Function

End Class

End Namespace
