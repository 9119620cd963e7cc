' Runs a stored procedure that takes no parameters on a fresh connection and returns a ProcResult
' that records the outcome. Execute builds the result, opens the connection with the credentials
' given to the constructor, and attaches Proc_InfoMessage so server messages collect into a
' StringBuilder. It then finalises the result with any caught exception. Whatever happens, the
' inner Finally attaches the messages, detaches the handler, clears related caches through
' CacheExpiry and closes the connection. The outer Finally hides the busy indicator that was shown
' at the start.
Imports System.Text

Namespace Silos.DBUser_DeleteIsNotVerified
    Public Class API

#Region " Per DB variables"
        Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials
        ''' <summary>
        ''' Shared between Execute, which replaces it on each call, and Proc_InfoMessage, which
        ''' appends to it.
        ''' </summary>
        Private _infoMessage As StringBuilder
#End Region

#Region "Per API variables"
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)
        Friend Property CacheName As String = "DBUser_DeleteIsNotVerified"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this ID, so no match and duplicate
                ' IDs both give False; for example, two items with ID 5 count as 2.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
#End Region

#Region "Constructor"
        Public Sub New(ByVal appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

        ' Direct methods

        Public Function Execute() As ZALRONOR.Common.DAL.Framework.ProcResult

#Region " Declarations "
            ' Left empty, so both the ProcResult and the command carry no parameters.
            Dim prmList As New List(Of SqlClient.SqlParameter)
            Dim err As String = Nothing
            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

#End Region

            Try

                Const thisProcName = "usp_Permissions_ProcessDBUser_DeleteIsNotVerified"

                Dim processRes As New ZALRONOR.Common.DAL.Framework.ProcResult With {
                .ProcName = thisProcName,
                .RootName = "DBUser_DeleteIsNotVerified",
                .Parameters = prmList,
                .ProcType = Constants.Enums.ProcType.PROCESS
                }

                ' The null-conditional call shows the indicator only when a handler is assigned;
                ' the outer Try guarantees the matching hide call.
                ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke

                Dim conn As New ZALRONOR.Common.DAL.Framework.Connection
                Dim comm As New SqlClient.SqlCommand
                Dim timeStamp As Long = Date.Now.Ticks
                Try
                    ' A fresh builder is made for each call.
                    _infoMessage = New StringBuilder
                    ' A failed open becomes an ordinary Exception carrying ConnectionError, so it
                    ' reaches the general Catch and is recorded through Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    With comm
                        .Connection = conn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(21105)
                        .CommandText = processRes.ProcName
                        .Parameters.AddRange(prmList.ToArray)

                        ' The handler is attached before ExecuteNonQuery so server messages
                        ' raised during execution are collected.
                        AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage

                        .ExecuteNonQuery()
                        ' Finalise gets the start ticks taken before the Try and no exceptions,
                        ' which marks the run as completed without error.
                        processRes.Finalise(err, timeStamp, Nothing, Nothing, Nothing)
                    End With

                Catch sqlEX As SqlClient.SqlException
                    ' SqlException is caught before Exception because it derives from it, and it
                    ' is passed in its own argument slot.
                    processRes.Finalise(err, timeStamp, Nothing, Nothing, sqlEX)
                Catch ex As Exception
                    processRes.Finalise(err, timeStamp, Nothing, ex, Nothing)
                Finally
                    ' Set in Finally so that messages raised before a failure still reach the
                    ' caller.
                    processRes.Information = _infoMessage

                    ' The command's Connection stays Nothing when OpenConn fails before it is
                    ' assigned, so this guard keeps RemoveHandler from failing.
                    If Not comm.Connection Is Nothing Then
                        RemoveHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Caches are cleared on failure as well as on success.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If Not conn Is Nothing Then conn.CloseConn()
                    conn.Dispose()
                    comm.Dispose()
                End Try

                ' Returning inside the outer Try still runs its Finally, so the busy indicator is
                ' hidden on this path too.
                Return processRes

            Finally
                ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke
            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As System.Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class
End Namespace
