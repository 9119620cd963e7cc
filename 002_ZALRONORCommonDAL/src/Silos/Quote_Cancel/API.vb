' Execute runs usp_ProcessQuote_Cancel for one quote ID, reads the ID back from the InputOutput
' parameter and returns a ProcResult. Exceptions inside the inner Try are passed to
' ProcResult.Finalise rather than rethrown by Execute. Server info messages reach Proc_InfoMessage
' while the command runs and are collected in _infoMessage, a builder held on the instance and
' replaced on each call. The cache expiry in the Finally runs whether the procedure succeeded or
' failed.
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Text

Namespace Silos.Quote_Cancel

    ''' <summary>
    ''' Cancels one quote, then clears every cache whose data can change as a result.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

        Friend Property CacheItemList As New BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)
        Friend Property CacheName As String = "Quote_Cancel"
        Private _infoMessage As StringBuilder
        ''' <summary>
        ''' Gives True only when exactly one item has the ID; no match or duplicate IDs both give
        ''' False.
        ''' </summary>
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(
            Optional ByVal QuoteID As Integer? = Nothing) As ZALRONOR.Common.DAL.Framework.ProcResult

            Dim RetProcResult As ZALRONOR.Common.DAL.Framework.ProcResult
            Dim Params As New List(Of SqlParameter)
            Dim ErrorMessage As String = Nothing

            ' Stamped before any work, so the activity time updates even when the call later
            ' fails.
            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                Params.Add(ParameterHelper.CreateParameter("QuoteID", SqlDbType.Int, ParameterDirection.InputOutput, QuoteID))
                RetProcResult = New ZALRONOR.Common.DAL.Framework.ProcResult With {
            .ProcName = "usp_ProcessQuote_Cancel",
            .RootName = "Quote_Cancel",
            .Parameters = Params,
            .ProcType = ZALRONOR.Common.DAL.Constants.Enums.ProcType.PROCESS,
            .PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
        }


                ' The outer Finally calls HideDALHourGlass on every exit path, including an
                ' exception while building the parameters.
                ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim cn As New ZALRONOR.Common.DAL.Framework.Connection()
                Dim cm As New SqlCommand()

                ' Taken before the connection opens, so the elapsed time passed to Finalise
                ' includes opening it.
                Dim StartTicks As Long = DateTime.Now.Ticks

                Try
                    ' A new builder per call keeps messages from an earlier call out of this
                    ' result.
                    _infoMessage = New StringBuilder()
                    cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cm.Connection = cn.Conn
                    cm.CommandType = CommandType.StoredProcedure
                    cm.CommandTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessQuote_Cancel)
                    cm.CommandText = RetProcResult.ProcName
                    cm.Parameters.AddRange(Params.ToArray)

                    ' Attached before ExecuteNonQuery so messages raised during the run are
                    ' caught, and removed in the Finally.
                    AddHandler cm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cm.ExecuteNonQuery()

                    ' A NULL written back by the procedure becomes Nothing; a value such as 42
                    ' becomes 42. The lookup by "@QuoteID" depends on the name the helper gave the
                    ' parameter.
                    If cm.Parameters("@QuoteID").Value Is DBNull.Value Then
                        RetProcResult.ReturnValue = Nothing
                    Else
                        RetProcResult.ReturnValue = CType(cm.Parameters("@QuoteID").Value, Integer?)
                    End If

                    RetProcResult.Finalise(ErrorMessage, StartTicks)

                Catch ex As SqlException
                    ' SQL errors go to a different argument position of Finalise than other
                    ' exceptions.
                    RetProcResult.Finalise(ErrorMessage, StartTicks, , , ex)
                Catch ex As System.Exception
                    RetProcResult.Finalise(ErrorMessage, StartTicks, , ex)
                Finally
                    RetProcResult.Information = _infoMessage
                    If cm.Connection IsNot Nothing Then
                        RemoveHandler cm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Runs after failures too, so the caches are cleared whether or not the cancel
                    ' took effect.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                    cm.Dispose()


                End Try

                Return RetProcResult

            Finally
                ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Each server message is appended on its own line.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
