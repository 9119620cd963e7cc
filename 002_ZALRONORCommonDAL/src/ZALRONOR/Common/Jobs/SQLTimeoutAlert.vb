' Runs a job that reports stored procedure timeouts. It reads one settings row holding the alert
' text, a time window, and the alert and autoscale flags, then logs the timeouts found in that
' window. When alerting is on, it may first raise the Azure level to a configured name. It then
' emails the timeout list to the configured recipients and logs each address. An empty settings
' result ends the job as complete, while more than one row is an error.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos

Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Jobs.Models
Imports ZALRONOR.Common.Structures

Imports System.Text

Namespace Global.ZALRONOR.Common.Jobs

    Public Class SQLTimeoutAlert
        Inherits BaseJob

#Region "Constructor(s)"
        Public Sub New(jobExecution As JobExecution)
            MyBase.New(jobExecution)
        End Sub
#End Region

#Region "Public Methods"
        Public Overrides Function Execute() As JobExecutionResult
            'Get the text for the timeoutAlert
            Dim ErrorLog_SQLTimeoutAlertTextCacheItem As CacheItem = RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.Get()

            ' The checks run in order: a failed read, then an empty result (nothing to report, so
            ' the job completes), then any row count other than one.
            If Not ErrorLog_SQLTimeoutAlertTextCacheItem.Success Then
                Return [Error](ErrorLog_SQLTimeoutAlertTextCacheItem, False)
            ElseIf ErrorLog_SQLTimeoutAlertTextCacheItem.IsEmpty Then
                Return JobCompletionResult
            ElseIf Not ErrorLog_SQLTimeoutAlertTextCacheItem.IsSingleRow Then
                Return [Error](ErrorLog_SQLTimeoutAlertTextCacheItem, True)
            End If

            ' All five values come from the single row. The DateTime and Boolean reads throw if
            ' their column holds DBNull, while the String read gives Nothing.
            Dim TimeOutAlertText As String = ErrorLog_SQLTimeoutAlertTextCacheItem.Data.Rows(0).Field(Of String)(ErrorLog_SQLTimeoutAlertText.Fields.TIMEOUTALERTTEXT)
            Dim FromDateTime As DateTime = ErrorLog_SQLTimeoutAlertTextCacheItem.Data.Rows(0).Field(Of DateTime)(ErrorLog_SQLTimeoutAlertText.Fields.FROMDATETIME)
            Dim ToDateTime As DateTime = ErrorLog_SQLTimeoutAlertTextCacheItem.Data.Rows(0).Field(Of DateTime)(ErrorLog_SQLTimeoutAlertText.Fields.TODATETIME)

            Dim IsAlert As Boolean = ErrorLog_SQLTimeoutAlertTextCacheItem.Data.Rows(0).Field(Of Boolean)(ErrorLog_SQLTimeoutAlertText.Fields.ISALERT)
            Dim IsAutoSQLTimeoutAzureLevel As Boolean = ErrorLog_SQLTimeoutAlertTextCacheItem.Data.Rows(0).Field(Of Boolean)(ErrorLog_SQLTimeoutAlertText.Fields.ISAUTOSQLTIMEOUTAZURELEVEL)

            AddInfo(TimeOutAlertText)

            'Get the list of timeouts
            Dim ErrorLog_SQLTimeoutListCacheItem As CacheItem = RENNONOR.DataLayer.ErrorLog_SQLTimeoutList.Get(FromDateTime, ToDateTime)
            ' A failed list read is recorded as an error, but the job carries on.
            If Not ErrorLog_SQLTimeoutListCacheItem.Success Then
                AddError(ErrorLog_SQLTimeoutListCacheItem.ExtendedErrorMessage)
            End If

            ' Each timeout row adds its event-name-count text to the job log.
            For Each dr As DataRow In ErrorLog_SQLTimeoutListCacheItem.Data.Rows
                AddInfo(dr.Field(Of String)(ErrorLog_SQLTimeoutList.Fields.EVENTNAMECOUNT), False)
            Next

            If IsAlert Then
                'Elevate Azure level
                If IsAutoSQLTimeoutAzureLevel AndAlso RENNONOR.DataLayer.IsAzure Then
                    'Get the level to autoscale to
                    Dim ConfigCacheItem As CacheItem = RENNONOR.DataLayer.Config.Get
                    ' Config must load as exactly one row, or the job ends with an error before
                    ' any email is sent.
                    If Not ConfigCacheItem.Success Then
                        Return [Error](ConfigCacheItem.ExtendedErrorMessage)
                    ElseIf Not ConfigCacheItem.IsSingleRow Then
                        Return [Error](ConfigCacheItem.SingleRowDataErrorMessage)
                    End If

                    Dim ElevatedAzureLevelName As String = ConfigCacheItem.Data.Rows(0).Field(Of String)(Config.Fields.ELEVATEDAZURELEVELNAME)

                    ' A DBNull level name reads as Nothing and ends the job before scaling is
                    ' attempted.
                    If ElevatedAzureLevelName Is Nothing Then
                        Return [Error]("Elevated Azure Level has not been specified")
                    End If

                    ' The helper is built from the job's schedule row and the base job's database
                    ' fields. SetAzureLevel writes its progress through AddInfo.
                    Dim jh As New JobHelper(_jobExecution.DBScheduleJobDataRow, _fromDatabase, _toDatabase, _toAppDbService)
                    Dim result As JobHelperResult = jh.SetAzureLevel(ElevatedAzureLevelName, AddressOf AddInfo)
                    ' A critical scaling error is only logged, so the alert email is still sent.
                    If result.IsCriticalError Then
                        AddError(result.CriticalErrorMessage)
                    End If
                End If

                ' Recipients are read after any scaling, so a failure here ends the job after the
                ' level change has already been attempted.
                Dim Config_SMSAlertRecipientListCacheItem As CacheItem = RENNONOR.DataLayer.Config_SMSAlertRecipientList.Get()
                If Not Config_SMSAlertRecipientListCacheItem.Success Then
                    Return [Error](Config_SMSAlertRecipientListCacheItem)
                End If

                Dim result1 As JobHelperResult = SendEmail(Config_SMSAlertRecipientListCacheItem, ErrorLog_SQLTimeoutListCacheItem, TimeOutAlertText)
                ' A critical send error ends the job before the emailed addresses are logged.
                If result1.IsCriticalError Then
                    Return [Error](result1)
                End If

                ' A blank log line separates the timeout list from one "Emailed" line per
                ' recipient row.
                AddInfo("")
                For Each dr As DataRow In Config_SMSAlertRecipientListCacheItem.Data.Rows
                    AddInfo($"Emailed {dr.Field(Of String)(Config_SMSAlertRecipientList.Fields.EMAILADDRESS)}", False)
                Next
            End If

            Return JobCompletionResult

        End Function
#End Region

#Region "Private Methods"

        ''' <summary>
        ''' The email body is the alert text, a blank line, then one line per timeout row in list
        ''' order. The subject names the application namespace. Recipients are taken from the
        ''' address and display name columns of the recipient list.
        ''' </summary>
        Private Function SendEmail(config_SMSAlertRecipientListCacheItem As CacheItem, errorLog_SQLTimeoutListCacheItem As CacheItem, timeOutAlertText As String) As JobHelperResult
            Dim sb As New StringBuilder

            sb.AppendLine(timeOutAlertText)
            sb.AppendLine()

            'Add each proc to the body of the email
            For Each dr As DataRow In errorLog_SQLTimeoutListCacheItem.Data.Rows
                sb.AppendLine(dr.Field(Of String)(ErrorLog_SQLTimeoutList.Fields.EVENTNAMECOUNT))
            Next

            Dim eh As New EmailHelper(DAL.Constants.Enums.RemoteServer.MainEmail, Nothing)
            eh.Subject = $"SQL Timeout Alert for {RENNONOR.AppNamespace}"
            eh.Body = sb.ToString
            eh.AddRecipientData(config_SMSAlertRecipientListCacheItem, Config_SMSAlertRecipientList.Fields.EMAILADDRESS, Config_SMSAlertRecipientList.Fields.DISPLAYNAME)
            Return eh.Send(True, Nothing, 2)
        End Function

#End Region

    End Class

End Namespace
