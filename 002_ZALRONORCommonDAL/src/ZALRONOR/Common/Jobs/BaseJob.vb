' Provides the shared base for scheduled and ad hoc jobs. A subclass implements Execute, and the
' host calls TryExecute, which records the event log ID, runs Execute and turns any thrown
' exception into a critical-error result. While running, a job records messages through AddInfo,
' AddWarning, AddError and AddSummary into per-instance lists. Errors and warnings are also echoed
' into the info text, and when an event log ID exists each info change is saved to the event log
' notes straight away. A job ends by returning JobCompletionResult, CompleteWithError or one of
' the Failed, Error or JobCriticalErrorResult members, and each of these calls Finalise and then
' folds the lists into the single JobExecutionResult created in the constructor.
Imports ZALRONOR.Common.DAL
Imports System.Text
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Jobs.Models
Imports ZALRONOR.Common.Structures
Imports Newtonsoft.Json.Linq

Namespace Global.ZALRONOR.Common.Jobs
    Public MustInherit Class BaseJob

        ''' <summary>
        ''' Source of the schedule data row that ParameterText, Name and every parameter read depend
        ''' on.
        ''' </summary>
        Protected _jobExecution As JobExecution
        ''' <summary>
        ''' Single result object for the whole run; every completion and critical-error path changes
        ''' and returns this same instance, so repeated reads keep adding to it.
        ''' </summary>
        Protected _jobExecutionResult As JobExecutionResult
        Protected _fromDatabase As AppDBCredentials
        Protected _toDatabase As AppDBCredentials
        ''' <summary>
        ''' Friend so the caller can replace or clear it; the constructor fills it from
        ''' RENNONOR.DataLayer.
        ''' </summary>
        Friend _toAppDbService As AppDBService
        Protected _infoList As New List(Of JobInfo)
        Protected _warningList As New List(Of JobWarning)
        Protected _summaryList As New List(Of Models.JobSummary)
        ''' <summary>
        ''' Set only by TryExecute; while it has no value, AddInfo keeps messages in memory and
        ''' skips the database save.
        ''' </summary>
        Private _eventLogID As Integer?

        ''' <summary>
        ''' Per-message cap applied by ErrorSummary(True) before the " ..." suffix is appended.
        ''' </summary>
        Private Const ERRORSUMMARYMAXLENGTH As Integer = 150

        Private Const CRITICALERRORPREFIX As String = "CRITICAL ERROR: "
        Private Const ERRORPREFIX As String = "ERROR: "
        Private Const WARNINGPREFIX As String = "WARNING: "
        Private Const VALIDATIONPREFIX As String = "VALIDATION: "

        Public MustOverride Function Execute() As JobExecutionResult

        Friend ReadOnly Property DBScheduleJobDataRow As DataRow
            Get
                Return _jobExecution.DBScheduleJobDataRow
            End Get
        End Property

        Friend ReadOnly Property ParameterText As String
            Get
                Return DBScheduleJobDataRow.Field(Of String)(Silos.DBScheduleJob.Fields.PARAMETERTEXT)
            End Get
        End Property

        Friend ReadOnly Property EventLogID As Integer?
            Get
                Return _eventLogID
            End Get
        End Property

        ''' <summary>
        ''' Auto-property whose backing field _ErrorList is what ErrorSummary and AddError use
        ''' directly.
        ''' </summary>
        Friend ReadOnly Property ErrorList As New List(Of JobError)

        Protected ReadOnly Property Name As String
            Get
                Return String.Format("Job ({0}) - ", DBScheduleJobDataRow.Field(Of String)(Silos.DBScheduleJob.Fields.JOBNAME))
            End Get
        End Property

        Protected ReadOnly Property JobCompletionResult As JobExecutionResult
            Get
                ' Finalise runs first so an overriding job can still add errors or warnings that
                ' the status check below then sees.
                Finalise()

                ' Errors outrank warnings: a run with both is reported as CompletedWithErrors, and
                ' its warning text still goes into WarningSummary.
                If (HasErrors) Then
                    ' The truncated form becomes the message shown to users, while the full
                    ' untruncated text goes to ErrorLog.
                    _jobExecutionResult.JobErrorMessage = ErrorSummary(True)
                    _jobExecutionResult.ErrorLog = ErrorSummary(False)
                    _jobExecutionResult.Result = EventStatus.CompletedWithErrors
                    _jobExecutionResult.HasErrors = True
                ElseIf (HasWarnings) Then
                    _jobExecutionResult.Result = EventStatus.CompletedWithWarnings
                    _jobExecutionResult.HasWarnings = True
                Else
                    _jobExecutionResult.Result = EventStatus.Completed
                End If

                _jobExecutionResult.Information = InfoText
                _jobExecutionResult.JobSummary = JobSummary
                _jobExecutionResult.WarningSummary = WarningSummary

                Return _jobExecutionResult
            End Get
        End Property

        Protected ReadOnly Property JobCriticalErrorResult(Optional errorMessage As String = Nothing, Optional appNamespace As String = Nothing) As JobExecutionResult
            Get
                ' With no message nothing is added to the error list, but the result is still
                ' marked as aborted with a critical error.
                If (errorMessage IsNot Nothing) Then
                    If (appNamespace IsNot Nothing) Then
                        Dim prefix As String = String.Concat(appNamespace, ": ")
                        ' Skips the prefix when the message already starts with it, so for
                        ' namespace "Billing" the message "Billing: timeout" stays as is rather
                        ' than becoming "Billing: Billing: timeout".
                        If (Not errorMessage.StartsWith(prefix)) Then
                            errorMessage = String.Concat(prefix, errorMessage)
                        End If
                    End If

                    ' Logged as critical, so ErrorSummary marks it with the CRITICAL ERROR prefix
                    ' and AddInfo echoes it in bold.
                    AddError(errorMessage, True)
                End If

                _jobExecutionResult.IsCriticalError = True
                Finalise()
                _jobExecutionResult.JobErrorMessage = ErrorSummary(True)
                _jobExecutionResult.ErrorLog = ErrorSummary(False)
                _jobExecutionResult.Result = EventStatus.AbortedWithCriticalError
                _jobExecutionResult.HasErrors = True
                _jobExecutionResult.Information = InfoText
                _jobExecutionResult.JobSummary = JobSummary
                _jobExecutionResult.WarningSummary = WarningSummary

                Return _jobExecutionResult
            End Get
        End Property

        Protected ReadOnly Property JobCriticalErrorResult(cacheItem As CacheItem, Optional isDataError As Boolean = False, Optional appNamespace As String = Nothing) As JobExecutionResult
            Get
                ' Chooses which of the cache item's messages is reported; only that message text
                ' is passed on.
                If isDataError Then
                    Return JobCriticalErrorResult(cacheItem.DataErrorMessage, appNamespace)
                End If

                Return JobCriticalErrorResult(cacheItem.ExtendedErrorMessage, appNamespace)
            End Get
        End Property

        Protected ReadOnly Property JobCriticalErrorResult(jobHelperResult As JobHelperResult, Optional appNamespace As String = Nothing) As JobExecutionResult
            Get
                Return JobCriticalErrorResult(jobHelperResult.CriticalErrorMessage, appNamespace)
            End Get
        End Property

        Protected ReadOnly Property JobCriticalErrorResult(procResult As ProcResult, Optional appNamespace As String = Nothing) As JobExecutionResult
            Get
                Return JobCriticalErrorResult(procResult.ExtendedErrorMessage, appNamespace)
            End Get
        End Property

        ''' <summary>
        ''' Failed and Error end the job with a critical error, as JobCriticalErrorResult does, so
        ''' read them once and return the result.
        ''' </summary>
        Protected Function Failed(errorMessage As String, Optional appNamespace As String = Nothing) As JobExecutionResult
            Return JobCriticalErrorResult(errorMessage, appNamespace)
        End Function

        Protected Function Failed(procResult As ProcResult, Optional appNamespace As String = Nothing) As JobExecutionResult
            Return JobCriticalErrorResult(procResult, appNamespace)
        End Function

        Protected Function [Error](errorMessage As String) As JobExecutionResult
            Return JobCriticalErrorResult(errorMessage)
        End Function

        Protected Function [Error](procResult As ProcResult) As JobExecutionResult
            Return JobCriticalErrorResult(procResult)
        End Function

        Protected Function [Error](cacheItem As CacheItem, Optional isDataError As Boolean = False) As JobExecutionResult
            Return JobCriticalErrorResult(cacheItem, isDataError)
        End Function

        Protected Function [Error](jobHelperResult As JobHelperResult) As JobExecutionResult
            Return JobCriticalErrorResult(jobHelperResult)
        End Function

        ''' <summary>
        ''' Records the error and completes the job as CompletedWithErrors rather than aborting it.
        ''' </summary>
        Protected Function CompleteWithError(errorMessage As String) As JobExecutionResult
            ' Recorded as a non-critical error, so JobCompletionResult reports CompletedWithErrors
            ' instead of AbortedWithCriticalError.
            AddError(errorMessage)
            Return JobCompletionResult
        End Function

        Protected Function CompleteWithError(procResult As ProcResult) As JobExecutionResult
            Return CompleteWithError(procResult.ExtendedErrorMessage)
        End Function

        Protected ReadOnly Property ErrorCount As Integer
            Get
                Return ErrorList.Count()
            End Get
        End Property

        Protected ReadOnly Property HasErrors As Boolean
            Get
                Return ErrorCount > 0
            End Get
        End Property

        Protected ReadOnly Property WarningCount As Integer
            Get
                Return _warningList.Count()
            End Get
        End Property

        Protected ReadOnly Property HasWarnings As Boolean
            Get
                Return WarningCount > 0
            End Get
        End Property

        Protected ReadOnly Property InfoText As String
            Get
                Dim infoBuilder As New StringBuilder()
                ' Each info entry becomes one line, so the blank entries AddInfo inserts show up
                ' as empty lines between messages.
                _infoList.ForEach(Sub(x) infoBuilder.AppendLine(x.InfoMessage))
                Return infoBuilder.ToString()
            End Get
        End Property

        Private ReadOnly Property JobSummary As String
            Get
                Dim summaryText As New StringBuilder()
                _summaryList.ForEach(Sub(x) summaryText.AppendLine(x.SummaryMessage))
                Return summaryText.ToString()
            End Get
        End Property

        Private ReadOnly Property WarningSummary As String
            Get
                Dim warningText As New StringBuilder()
                _warningList.ForEach(Sub(x) warningText.AppendLine(x.WarningMessage))
                Return warningText.ToString()
            End Get
        End Property

        Protected ReadOnly Property ErrorSummary(Optional truncateErrors As Boolean = False) As String
            Get
                Dim errorText As New StringBuilder()

                ' Reads the backing field of ErrorList; entries keep the order in which they were
                ' added.
                For Each errorItem In _ErrorList
                    Dim errorMessage As String = String.Empty

                    If (errorItem.IsCriticalError) Then
                        errorMessage += CRITICALERRORPREFIX
                    End If

                    errorMessage += errorItem.ErrorMessage

                    If truncateErrors Then
                        ' Only a CRLF pair triggers the first-line cut; a message using bare line
                        ' feeds passes this check and is only length-limited below.
                        If errorMessage.Contains(vbCrLf) Then
                            ' keep only the first line of a multi-line error
                            errorMessage = errorMessage.Replace(Convert.ToChar(13), "").Split(Convert.ToChar(10))(0) & " ..."
                        End If

                        ' Example: a 200-character single-line error keeps its first 150
                        ' characters plus " ...", 154 in all; a multi-line error already cut to a
                        ' long first line plus " ..." can be shortened again here.
                        If errorMessage.Length > ERRORSUMMARYMAXLENGTH Then
                            errorMessage = errorMessage.Substring(0, ERRORSUMMARYMAXLENGTH) & " ..."
                        End If
                    End If

                    errorText.AppendLine(errorMessage)
                    ' The empty line after each entry keeps errors visibly separated in the
                    ' summary.
                    errorText.AppendLine()
                Next

                Return errorText.ToString()
            End Get
        End Property

        Public Overridable ReadOnly Property CustomJobName As String
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Creates the result from the execution up front, so TryExecute and every completion path
        ''' share one instance.
        ''' </summary>
        Protected Sub New(jobExecution As JobExecution)
            _jobExecution = jobExecution
            If (_toAppDbService Is Nothing) Then
                _toAppDbService = RENNONOR.DataLayer
            End If

            _jobExecutionResult = New JobExecutionResult(jobExecution)
        End Sub

        Friend Function TryExecute(eventLogID As Integer?) As JobExecutionResult
            _eventLogID = eventLogID
            _jobExecutionResult.EventLogID = eventLogID

            ' If the result is already marked critical before Execute runs, the job is not
            ' executed and that result is returned unchanged.
            If (_jobExecutionResult.IsCriticalError) Then
                Return _jobExecutionResult
            End If

            ' Exceptions do not escape: each becomes a critical-error result with its message
            ' added to the error list.
            Try
                Return Execute()
            Catch ex As CacheItemException
                Return JobCriticalErrorResult(String.Format("{0}{1}{2}{3}", ex.Message, vbCrLf, vbCrLf, ex.ParameterText))
            Catch ex As Exception
                Return JobCriticalErrorResult(String.Format("An unhandled exception occurred:{0}{1}{2}", vbCrLf, vbCrLf, ex.Message))
            End Try
        End Function

        Friend Sub ClearAppDbService()
            _toAppDbService = Nothing
        End Sub

        ''' <summary>
        ''' Empty hook that every completion and critical-error path calls before building the
        ''' result; derived jobs can override it to add final errors, warnings or summaries.
        ''' </summary>
        Friend Overridable Sub Finalise()

        End Sub

        Protected Sub AddInfo(text As String, Optional lineBreak As Boolean = True, Optional isBold As Boolean = False)
            ' Strips trailing CR and LF characters so the spacing below is controlled only by the
            ' blank entries.
            text = text.TrimEnd(vbCrLf.ToCharArray())

            ' Adds a blank separator before the new text only when the last entry is non-empty, so
            ' consecutive line-break messages end up separated by exactly one blank line.
            If (lineBreak AndAlso _infoList.Count > 0) Then
                Dim lastInfoText As String = _infoList(_infoList.Count - 1).InfoMessage

                If lastInfoText <> "" OrElse (lastInfoText.Length > 1 AndAlso lastInfoText.Substring(lastInfoText.Length - 2, 2) <> vbCrLf) Then
                    _infoList.Add(New JobInfo(""))
                End If
            End If

            If isBold Then
                ' use markup for bold text
                text = String.Format("<b>{0}</b>", text)
            End If

            _infoList.Add(New JobInfo(text))

            If lineBreak Then
                _infoList.Add(New JobInfo(""))
            End If

            ' update in database if executed as a schedule
            If _eventLogID.HasValue Then
                ' Rebuilds the full info text on each call, so the saved notes show progress while
                ' the job is still running; each call costs one database save.
                _jobExecutionResult.Information = InfoText
                RENNONOR.DataLayer.EventLog_Notes.Save(_eventLogID, _jobExecutionResult.ResultText())
            End If
        End Sub

        Protected Sub AddError(errorMessage As String)
            AddError(errorMessage, False)
        End Sub

        Protected Sub AddWarning(warningMessage As String, Optional isValidation As Boolean = False)
            ' Kept in the warning list for the status and summary, and echoed in bold into the
            ' info text with a VALIDATION or WARNING prefix.
            _warningList.Add(New JobWarning(warningMessage))
            AddInfo(String.Format("{0}{1}", If(isValidation, VALIDATIONPREFIX, WARNINGPREFIX), warningMessage), True, True)
        End Sub

        Protected Sub AddSummary(summaryMessage As String)
            _summaryList.Add(New Models.JobSummary(summaryMessage))
        End Sub

        Private Sub AddError(errorMessage As String, isCriticalError As Boolean)
            ' Writes to ErrorList's backing field; AddInfo then saves the message to the event log
            ' notes when an event log ID is set.
            _ErrorList.Add(New JobError(errorMessage, isCriticalError))
            AddInfo(String.Format("{0}{1}", If(isCriticalError, CRITICALERRORPREFIX, ERRORPREFIX), errorMessage), True, True)
        End Sub

        ''' <summary>
        ''' Returns Nothing, which for a value type such as Integer means its default 0, when there
        ''' is no parameter text, the field is missing, empty or the text NULL, or conversion fails.
        ''' </summary>
        Public Function GetParameter(Of T)(fieldName As String) As T
            Dim value As T

            If (ParameterText Is Nothing) Then
                Return Nothing
            End If

            ' Text containing "@Name = " is read in the command format, and this match is
            ' case-sensitive; otherwise the whole text must parse as a JSON object, where the
            ' lookup ignores case and JObject.Parse throws on non-JSON text.
            Dim s As String = String.Format("@{0} = ", fieldName)
            Dim dataObjectValue As Object

            If (ParameterText.ToString().Contains(s)) Then
                ' frontend passes any function and command parameters back to their respective python commands
                ' we can access these values from within our jobs in this way

                Dim startPos As Integer = ParameterText.IndexOf(s) + s.Length()
                Dim paramValue As String = ParameterText.Substring(startPos, ParameterText.Length() - startPos)

                ' Everything after the marker up to the end of the text is kept, so for "@Days = 7
                ' @Mode = x" the remainder is "7 @Mode = x" before GeneralHelpers.TrimBeforeFirst
                ' with "@" and the trim are applied.
                dataObjectValue = GeneralHelpers.TrimBeforeFirst(paramValue, "@").Trim()
            Else
                ' frontend passes any task parameters back to their respective jobs as an encapsulated object
                ' we can access any values from within our jobs in this way

                Dim dataObject As JObject = JObject.Parse(ParameterText)

                ' get data object value using field name
                dataObjectValue = dataObject.GetValue(fieldName, StringComparison.OrdinalIgnoreCase)?.Value(Of String)()
            End If

            ' validate parameter value found
            If dataObjectValue Is Nothing OrElse dataObjectValue.ToString() = "" OrElse dataObjectValue.ToString() = "NULL" Then
                Return Nothing
            End If

            ' take care of basic parameter type conversions directly
            If GetType(T) Is GetType(String) Then
                ' Strings are returned without conversion; the DateTime? and general cases below
                ' only run for other types.
                Return dataObjectValue
            End If

            ' A value not exactly in month/day/year hour:minute:second layout makes ParseExact
            ' throw instead of returning Nothing, and when called from Execute, TryExecute turns
            ' that into a critical error.
            If GetType(T) Is GetType(DateTime?) Then

                ' json dates are passed from the frontend using en-US invariant english localisation
                Return CType(CObj(DateTime.ParseExact(dataObjectValue.ToString(), "MM/dd/yyyy HH:mm:ss", Globalization.DateTimeFormatInfo.InvariantInfo)), T)
            End If

            ' use try parse to attempt conversions to basic types
            If TryParse(dataObjectValue.ToString(), value) Then
                Return value
            End If

            ' Reached when the converter fails; for example, GetParameter(Of Integer) on "abc"
            ' gives 0, while "7" would have converted to 7 above.
            Return Nothing
        End Function

        Public Function TryParse(Of T)(s As String, ByRef value As T) As Boolean
            ' Uses the TypeDescriptor converter registered for T; any exception during conversion,
            ' including an unsupported string, yields False and sets value to Nothing.
            Dim converter = System.ComponentModel.TypeDescriptor.GetConverter(GetType(T))
            Try
                value = DirectCast(converter.ConvertFromString(s), T)
                Return True
            Catch
                value = Nothing
                Return False
            End Try
        End Function

    End Class
End Namespace
