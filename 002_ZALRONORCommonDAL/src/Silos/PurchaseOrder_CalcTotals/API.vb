' Runs usp_ProcessPurchaseOrder_CalcTotals for one purchase order and returns the outcome as a
' ProcResult. Execute builds the parameter, opens a connection and attaches Proc_InfoMessage
' before the proc runs. That handler writes server messages into _infoMessage, which is instance
' state shared by the two methods and replaced on each call. In the Finally, the messages are
' copied into the result, the handler is detached, dependent silo caches are cleared through
' CacheExpiry, and the connection is closed. The hourglass hook is shown before the work and
' hidden in the outer Finally.
Imports System.Text
Imports ZALRONOR.Common.DAL.Framework
Imports System.Collections.Concurrent

Imports System.Data
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.PurchaseOrder_CalcTotals

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Execute and Proc_InfoMessage share this builder, which Execute replaces at the start of
        ''' each run.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "PurchaseOrder_CalcTotals"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional ByVal PurchaseOrderID As Integer? = Nothing) As ProcResult

            Dim sqlParams As New List(Of SqlParameter)
            Dim ModuleName As String = Nothing

            'Update the last activity datetime
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' A Nothing PurchaseOrderID is still added, and is passed straight to the
                ' parameter helper.
                sqlParams.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))

                Dim res As New Framework.ProcResult With {
                                .ProcName = "usp_ProcessPurchaseOrder_CalcTotals",
                                .RootName = "PurchaseOrder_CalcTotals",
                                .Parameters = sqlParams,
                                .ProcType = ProcType.PROCESS,
                                .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Framework.Connection
                Dim sqlComm As New SqlCommand
                Dim starttime As Long = Date.Now.Ticks

                Try
                    ' A new builder per call keeps messages from an earlier run out of this
                    ' result. It is created before anything can fail, so the Finally never assigns
                    ' Nothing.
                    _infoMessage = New StringBuilder

                    'Open the connection
                    conn.OpenConn(_appDbCredentials.Server,
                                      _appDbCredentials.Database,
                                      _appDbCredentials.UserName,
                                      _appDbCredentials.Password)

                    sqlComm.Connection = conn.Conn
                    sqlComm.CommandType = System.Data.CommandType.StoredProcedure
                    ' The timeout is looked up per procedure from the data layer, unlike ProcName,
                    ' which comes from the result object.
                    sqlComm.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessPurchaseOrder_CalcTotals)
                    sqlComm.CommandText = res.ProcName
                    sqlComm.Parameters.AddRange(sqlParams.ToArray)

                    'Add a handler for print statements
                    ' The handler is attached before ExecuteNonQuery, so PRINT and other
                    ' informational messages raised during the run are captured.
                    AddHandler sqlComm.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

                    sqlComm.ExecuteNonQuery()

                    res.Finalise(ModuleName, starttime, Nothing, Nothing, Nothing)

                Catch ex As SqlException
                    res.Finalise(ModuleName, starttime, Nothing, Nothing, ex)
                Catch ex As Exception
                    res.Finalise(ModuleName, starttime, Nothing, ex, Nothing)
                Finally
                    ' This is assigned in Finally so that any messages gathered before a failure
                    ' reach the caller; if OpenConn throws, the builder is simply empty.
                    res.Information = _infoMessage
                    ' Connection is still Nothing if OpenConn failed before it was assigned, so
                    ' the guard avoids dereferencing it. The cache expiry after it runs whether
                    ' the proc succeeded or failed.
                    If sqlComm.Connection IsNot Nothing Then
                        'Remove the handler for print statements
                        RemoveHandler sqlComm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    'Expire cache
                    CacheExpiry.ExpireProcessRelatedCache()

                    conn?.CloseConn()
                    conn.Dispose()
                    sqlComm.Dispose()
                End Try

                ' The result is returned after the inner Finally, so Information and the cleared
                ' caches are already in place.
                Return res

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Each server message is appended as its own line, in the order the connection raises it.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
