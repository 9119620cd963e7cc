' Writes one supplier contact log entry through a stored procedure and offers a by-ID lookup of a
' per-instance cache. Save builds one parameter per argument, with ContactLogID as the only
' input-output parameter, so the database can hand back the saved entry's ID. It runs the
' procedure on a connection opened from the credentials given to the constructor and packs timing,
' errors and the returned ID into a ProcResult. Whatever the outcome, Save then calls the
' CacheExpiry class declared below, which clears the related client, supplier and contact log
' caches. The hourglass callbacks bracket the database work.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.Helpers

Namespace Silos.ContactLog_Supplier
Public Class API
#Region " Public Properties "

#End Region

#Region " Private Properties "
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Holds the cached items that CacheExists scans; each API instance starts with its own empty
    ''' collection.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    ''' <summary>
    ''' NameOf on the enclosing namespace gives the text "ContactLog_Supplier".
    ''' </summary>
    Friend Property CacheName As String = NameOf(ContactLog_Supplier)
#End Region

#Region " Indexers "
    ''' <summary>
    ''' Checks for existence of the item in the cache
    ''' </summary>
    ''' <param name="id" ></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
        Get
            ''I case the Cache has been updated since last access, perform the normal linq ops on the current cache copy
            Dim LocalReference = CacheItemList
            ' A linear scan over every cached item, matching on CacheItemID only.
            Dim ItemList = LocalReference.Where(Function(item) item.CacheItemID = id)
            ' Count walks the whole filtered sequence. Only exactly one match returns True, so no
            ' match and two entries with the same ID both give False.
            Dim itemCount = ItemList.Count

            'Return True if the item exists and False if not
            Return itemCount = 1
        End Get
    End Property
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Credentials are only stored here and read on every Save to open the connection; constructing
    ''' does not connect.
    ''' </summary>
    Public Sub New(appDbCredentials As AppDBCredentials)
        MyBase.New()
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region " Save 'Modification' Operations "
    ''' <summary>
    ''' Save a ContactLog_Supplier item to the database
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Save([ActionByUID] As Integer?, [ActionDate] As DateTime?, [ActionPriorityID] As Integer?, [AddedByUID] As Integer?, [AddedDateTime] As DateTime?, [CompletedByUID] As Integer?, [CompletedDateTime] As DateTime?, [ContactID] As Integer?, [ContactLogID] As Integer?, [Notes] As String, [Subject] As String, [SupplierID] As Integer?) As ProcResult
        'Declare any parameters required for calling the stored procedure
        Dim params As New List(Of SqlParameter)()
        ' errMsg stays Nothing and is passed unchanged to each Finalise call.
        Dim errMsg As String = Nothing

        ' Stamped before any parameter is built, so activity is recorded even for a save that
        ' fails.
        RENNONOR.LastActivityDateTime = DateTime.Now

        ' The outer Try exists so the hourglass is hidden in its Finally; database errors are
        ' handled by the inner Try.
        Try
            params.Add(ParameterHelper.CreateParameter(NameOf([ActionByUID]), SqlDbType.Int, ParameterDirection.Input, [ActionByUID]))
            ' ActionDate is sent as SqlDbType.Date, so its time part is dropped, while
            ' AddedDateTime and CompletedDateTime are sent as DateTime and keep theirs.
            params.Add(ParameterHelper.CreateParameter(NameOf([ActionDate]), SqlDbType.Date, ParameterDirection.Input, [ActionDate]))
            params.Add(ParameterHelper.CreateParameter(NameOf([ActionPriorityID]), SqlDbType.Int, ParameterDirection.Input, [ActionPriorityID]))
            params.Add(ParameterHelper.CreateParameter(NameOf([AddedByUID]), SqlDbType.Int, ParameterDirection.Input, [AddedByUID]))
            params.Add(ParameterHelper.CreateParameter(NameOf([AddedDateTime]), SqlDbType.DateTime, ParameterDirection.Input, [AddedDateTime]))
            params.Add(ParameterHelper.CreateParameter(NameOf([CompletedByUID]), SqlDbType.Int, ParameterDirection.Input, [CompletedByUID]))
            params.Add(ParameterHelper.CreateParameter(NameOf([CompletedDateTime]), SqlDbType.DateTime, ParameterDirection.Input, [CompletedDateTime]))
            params.Add(ParameterHelper.CreateParameter(NameOf([ContactID]), SqlDbType.Int, ParameterDirection.Input, [ContactID]))
            ' The value the procedure writes into this InputOutput parameter is read back after
            ' execution as the save's result.
            params.Add(ParameterHelper.CreateParameter(NameOf([ContactLogID]), SqlDbType.Int, ParameterDirection.InputOutput, [ContactLogID]))
            params.Add(ParameterHelper.CreateParameter(NameOf([Notes]), SqlDbType.VarChar, ParameterDirection.Input, [Notes]))
            params.Add(ParameterHelper.CreateParameter(NameOf([Subject]), SqlDbType.VarChar, ParameterDirection.Input, [Subject]))
            params.Add(ParameterHelper.CreateParameter(NameOf([SupplierID]), SqlDbType.Int, ParameterDirection.Input, [SupplierID]))

            'Create a new instance of the Procedure object to encapsulate the call to the DB
            Dim proc As ProcResult = New ProcResult() With {
                .ProcName = "usp_SaveContactLog_Supplier",
                .RootName = "ContactLog_Supplier",
                .Parameters = params,
                .ProcType = Enums.ProcType.SAVE,
                .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            }

            ' Null-conditional invoke: with no callback registered, nothing happens.
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Framework.Connection()
            Dim sqlCmd As SqlCommand
            ' The start tick is taken before the connection opens, so any duration Finalise
            ' derives from it includes connecting as well as execution.
            Dim startTick As Long = DateTime.Now.Ticks
            Try
                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                'Create the SQLCommand
                sqlCmd = New SqlCommand() With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveContactLog_Supplier),
                    .CommandText = proc.ProcName
                }
                ' These are the same SqlParameter objects stored in proc.Parameters, so output
                ' values set by the call are visible through the returned ProcResult too.
                sqlCmd.Parameters.AddRange(params.ToArray())

                sqlCmd.ExecuteNonQuery()


                ' The lookup uses the "@"-prefixed name, which must match the ParameterName given
                ' to the ContactLogID parameter. A DBNull output means no ID came back; the
                ' exception thrown is caught below and recorded on proc.
                If sqlCmd.Parameters("@ContactLogID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for ContactLogID")
                Else
                    ' For example, an output value of 42 becomes ReturnValue 42.
                    proc.ReturnValue = CType(sqlCmd.Parameters("@ContactLogID").Value, Integer?)
                End If

                ' Success path: both exception slots are Nothing.
                proc.Finalise(errMsg, startTick, Nothing, Nothing, Nothing)
            Catch sqlex As SqlException
                ' A SqlException goes in the last slot and any other exception in the one before.
                ' This catch must stay first because SqlException is also an Exception.
                proc.Finalise(errMsg, startTick, Nothing, Nothing, sqlex)
            Catch ex As Exception
                proc.Finalise(errMsg, startTick, Nothing, ex, Nothing)
            Finally
                ' Runs in Finally, so caches are cleared after failed saves as well as successful
                ' ones.
                CacheExpiry.ExpireSaveRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try
            ' Database errors were caught above, so callers learn of failure through the returned
            ' ProcResult rather than an exception.
            Return proc
        Finally
            ' Runs however Save leaves, including when building a parameter throws before the
            ' hourglass was shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

#End Region

End Class
''' <summary>
''' Called by Save after each attempt. It empties the client, contact log and supplier caches and
''' raises the menu-count refresh flag alongside the action-count clear.
''' </summary>
Public Class CacheExpiry
#Region " Constructors "
    Public Shared Sub ExpireSaveRelatedCache()

        RENNONOR.DataLayer.Client.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.ContactLog.CacheItemList.Clear() 'Single items only
        RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
        RENNONOR.IsRefreshMenuCount = True
        RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
        RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
        RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
    End Sub
#End Region

End Class
End Namespace
