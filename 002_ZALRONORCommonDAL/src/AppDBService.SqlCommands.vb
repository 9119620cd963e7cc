' Runs SQL text on the connection held by DBConnection.Conn and wraps the outcome in Framework
' result objects instead of letting errors escape. ExecuteSqlCommand runs one non-query.
' ExecuteSqlScript runs several batches inside one transaction. ExecuteSqlSelect fills a
' DataTable. Each method records its start ticks and hands them to Finalise together with any
' caught error. The two non-query methods share the instance's InfoMessage collection, and both
' close the connection when they finish.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports ZALRONOR.Common.DAL.Framework

Partial Public Class AppDBService

    ''' <summary>
    ''' Returns a ProcResult even when the command fails, so callers must inspect the result rather
    ''' than catch exceptions.
    ''' </summary>
    Public Function ExecuteSqlCommand(sql As String, Optional timeout? As Integer = Nothing, Optional isHideParameterText As Boolean = False) As Framework.ProcResult
        Dim Start As Long = DateTime.Now.Ticks

        Dim cmd As SqlCommand = Me.DBConnection.Conn.CreateCommand()
        cmd.CommandText = sql

        Dim _result As New Framework.ProcResult() With {
        .CommandText = sql,
        .IsHideParameterText = isHideParameterText
    }

        ' InfoMessage is instance state shared with ExecuteSqlScript, so it is emptied before the
        ' handler is attached and is then copied into the result in Finally.
        InfoMessage.Clear()

        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        If timeout.HasValue Then cmd.CommandTimeout = timeout.Value
        Try

            cmd.ExecuteNonQuery()

            _result.Finalise(Nothing, Start, Nothing, Nothing, Nothing)

        Catch ex As SqlException

            ' A SqlException goes in the last Finalise argument and any other exception in the one
            ' before it, so callers can tell database errors from others.
            _result.Finalise(Nothing, Start, Nothing, Nothing, ex)

        Catch ex As Exception

            _result.Finalise(Nothing, Start, Nothing, ex, Nothing)

        Finally
            _result.Information = Me.InfoMessage
            If Not cmd.Connection Is Nothing Then
                RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' The connection comes from DBConnection.Conn, so it is closed here whether the
                ' command succeeded or failed.
                cmd.Connection.Close()
            End If
            cmd.Connection = Nothing
            cmd = Nothing
        End Try

        Return _result
    End Function

    Public Function ExecuteSqlScript(sql As String, Optional timeout? As Integer = Nothing) As Framework.ProcResult
        Dim Start As Long = DateTime.Now.Ticks

        Dim cmd As SqlCommand = Me.DBConnection.Conn.CreateCommand()
        ' The transaction is begun before the Try, so an error here, such as a connection that is
        ' not open, reaches the caller rather than the result.
        Dim Transaction As SqlTransaction = Me.DBConnection.Conn.BeginTransaction

        Dim _result As New Framework.ProcResult() With {
            .CommandText = sql
        }
        InfoMessage.Clear()
        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        If timeout.HasValue Then cmd.CommandTimeout = timeout.Value
        Try
            sql &= vbCrLf
            ' With "A\r\nGO\r\nB", the appended CRLF gives the pieces "A\r\n" and "B\r\n". A
            ' trailing "GO\r\n" also splits cleanly and leaves an empty last piece, which the
            ' check below skips.
            Dim scripts() As String = Regex.Split(sql, "GO" & vbCrLf)
            For Each script As String In scripts
                If script <> "" Then
                    ' A command on a connection with a pending transaction must be enlisted in it,
                    ' or ExecuteNonQuery throws.
                    cmd.Transaction = Transaction
                    cmd.CommandText = script
                    cmd.ExecuteNonQuery()
                End If
            Next
            Transaction.Commit()
            _result.Finalise(Nothing, Start, Nothing, Nothing, Nothing)
        Catch ex As SqlException
            Try
                ' Transaction.Connection is Nothing once the transaction has completed, and
                ' Rollback would then throw.
                If Not Transaction.Connection Is Nothing Then
                    Transaction.Rollback()
                End If
                _result.Finalise(Nothing, Start, Nothing, Nothing, ex)
            Catch ex1 As SqlException
                _result.Finalise(Nothing, Start, Nothing, Nothing, ex1)
            End Try
        Catch ex As Exception
            Try
                If Not Transaction.Connection Is Nothing Then
                    Transaction.Rollback()
                End If

                _result.Finalise(Nothing, Start, Nothing, ex, Nothing)
            Catch ex1 As SqlException
                _result.Finalise(Nothing, Start, Nothing, Nothing, ex1)
            End Try
        Finally
            _result.Information = Me.InfoMessage
            If Not cmd.Connection Is Nothing Then
                RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.Connection.Close()
            End If
        End Try
        Return _result
    End Function

    ''' <summary>
    ''' Fill opens a closed connection and restores its state afterwards, so this method does not
    ''' close it explicitly.
    ''' </summary>
    Public Function ExecuteSqlSelect(sql As String, Optional timeout? As Integer = Nothing) As Framework.CacheItem
        Dim Start As Long = DateTime.Now.Ticks

        Dim dat As New SqlDataAdapter
        Dim dt As New DataTable
        Dim cmd As SqlCommand = Me.DBConnection.Conn.CreateCommand()
        Dim _result As New Framework.CacheItem() With {
            .SelectCommand = sql
        }
        If timeout.HasValue Then cmd.CommandTimeout = timeout.Value
        Try

            cmd.CommandText = sql

            dat.SelectCommand = cmd
            dt.BeginLoadData()
            dat.Fill(dt)
            dt.EndLoadData()

            _result.MasterData = dt
            ' The ID is taken from the current ticks when the fill finishes, not from the start
            ' time.
            _result.CacheItemID = DateTime.Now.Ticks

            _result.Finalise(Nothing, Start, Nothing, Nothing, Nothing)

        Catch ex As SqlException

            _result.Finalise(Nothing, Start, Nothing, Nothing, ex)

        Catch ex As Exception

            _result.Finalise(Nothing, Start, Nothing, ex, Nothing)

        Finally
            dat.Dispose()
            dt.Dispose()
        End Try

        Return _result
    End Function

End Class
