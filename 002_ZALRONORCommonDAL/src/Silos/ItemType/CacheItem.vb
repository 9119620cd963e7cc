' Holds one cached ItemType query result, keyed by its IsActive flag, and produces filtered copies
' of it. API.Get fills MasterData from usp_GetItemType using SQLParameters and stores the item. It
' then calls ApplyLinq with the caller's flag and returns that separate copy, not the cached
' entry.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports ZALRONOR.Common.Helpers

Namespace Silos.ItemType
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property IsActive As Boolean

        ''' <summary>
        ''' Builds a new list on each read, holding the single IsActive bit parameter that API.Get
        ''' passes to the stored procedure.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim paramList As New List(Of SqlParameter)
                paramList.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                Return paramList
            End Get
        End Property

        ''' <summary>
        ''' The filter parameters are the same set as the SQL ones.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim paramList As New List(Of SqlParameter)
                paramList.AddRange(SQLParameters)
                Return paramList
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(IsActive As Boolean)
            Me.IsActive = IsActive
        End Sub

        Public Function ApplyLinq(IsActive As Boolean) As CacheItem
            Dim result As CacheItem
            Dim tempCacheItem As New CacheItem(Me.IsActive)
            ' The requested flag replaces the constructor value, so the filter uses the caller's
            ' IsActive rather than the cached one.
            tempCacheItem.IsActive = IsActive

            tempCacheItem.CacheItemID = Me.CacheItemID
            tempCacheItem.CacheExpiryMins = Me.CacheExpiryMins
            tempCacheItem.ExpiryDateTime = Me.ExpiryDateTime
            tempCacheItem.ProcName = Me.ProcName
            tempCacheItem.RootName = Me.RootName

            If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
                'We do have some params to try
                Dim temptDataTable As IEnumerable(Of DataRow)

                Try
                    ' False keeps every row; True keeps only rows whose ISACTIVE column is true.
                    ' With five cached rows of which three are active, ApplyLinq(True) gives three
                    ' and ApplyLinq(False) gives five. The query runs lazily, when it is
                    ' enumerated below.
                    temptDataTable = From row In Me.MasterData Where (
                        (Not tempCacheItem.IsActive OrElse
                        (tempCacheItem.IsActive AndAlso
                                row.Field(Of Boolean)(Fields.ISACTIVE))))
                Catch ex As Exception
                    Throw New Exception($"Linq filtering exception for ItemType", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so the empty case clones the master
                ' instead, keeping its columns but no rows.
                If Not temptDataTable Is Nothing AndAlso temptDataTable.Count > 0 Then
                    tempCacheItem.MasterData = temptDataTable.CopyToDataTable
                Else
                    'We have no rows so still need to clone to keep the column 
                    'structure for downstream 
                    tempCacheItem.MasterData = Me.MasterData.Clone
                End If

            Else
                'We must have not had any parameters but we have got ourself here so
                'We can now copy the full set of data
                tempCacheItem.MasterData = MasterData.Copy
            End If

            result = tempCacheItem

            Return result

        End Function

    End Class
End Namespace
