' Holds the outcome of one data-layer call, either a stored procedure or a raw SQL command, and
' turns it into error, user and log text. Callers fill in the call details and then invoke
' Finalise once with whatever went wrong. Finalise classifies the failure into ErrorNumber,
' ErrorTypeID and ErrorTypeName, measures the elapsed time, and passes failures or slow calls to
' RENNONOR.DataLayer.ErrorLog.Save. The read-only message properties are rebuilt from this state
' on every read.
Imports System.Text
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers

Namespace Framework
Public Class ProcResult
    Public Property ProcName As String
    Friend Property RootName As String
    Public Property CommandText As String
    Public Property Parameters As List(Of SqlClient.SqlParameter)

    ''' <summary>
    ''' Compared in seconds: Finalise divides the millisecond ExecutionTime by 1000 before testing
    ''' it against this value.
    ''' </summary>
    Public Property PerformanceLogThreshold As Integer

    Public Property ReturnValue As Integer?

    Public Property ErrorNumber As Integer?
    Public Property ErrorTypeID As ErrorType
    Public Property ErrorTypeName As String
    Private _errorMessage As String

    Public Property ExecutionTime As Integer?
    Public Property ProcType As ProcType

    ''' <summary>
    ''' Collects informational text; reading InformationString strips noise from this builder in
    ''' place.
    ''' </summary>
    Public Property Information As New StringBuilder("")
    Public Property IsHideParameterText As Boolean

    Public ReadOnly Property EventName As String
        Get
            ' Only DAL-side failures are named after RootName and the kind of call, e.g. RootName
            ' "ActionFilter" with SAVE gives "ActionFilter.Save"; any other ProcType leaves the
            ' suffix empty, giving "ActionFilter.".
            If ErrorTypeID = ErrorType.DALException OrElse ErrorTypeID = ErrorType.DALValidation Then
                Dim procTypeText As String = Nothing
                If ProcType = ProcType.SAVE Then
                    procTypeText = "Save"
                ElseIf ProcType = ProcType.DELETE Then
                    procTypeText = "Delete"
                ElseIf ProcType = ProcType.PROCESS Then
                    procTypeText = "Execute"
                End If
                Return String.Format("{0}.{1}", RootName, procTypeText)
            ElseIf CommandText IsNot Nothing Then
                Return "SQL Command"
            Else
                Return ProcName
            End If
        End Get
    End Property
    Public ReadOnly Property ParameterText As String
        Get
            ' Hidden text yields Nothing, so the SQL section of ExtendedErrorMessage comes out
            ' empty and the error log receives Nothing.
            If IsHideParameterText Then Return Nothing

            If CommandText IsNot Nothing Then
                Return CommandText
            End If
            Return ParameterHelper.ParameterText(ProcName, Parameters)
        End Get
    End Property
    Public ReadOnly Property ExtendedErrorMessage As String
        Get
            Return String.Format("Failed to execute '{0}'{1}{2}{3}: {4}{5}{6}SQL: {7}", EventName, vbNewLine, vbNewLine, ErrorTypeName, ErrorMessage, vbNewLine, vbNewLine, ParameterText)
        End Get
    End Property
    ''' <summary>
    ''' The raw text is stored untouched and every read returns a cleaned copy, so the result
    ''' depends on ErrorTypeID at read time, not at assignment.
    ''' </summary>
    Public Property ErrorMessage As String
        Set(value As String)
            _errorMessage = value
        End Set
        Get
            Return CleanErrorMessage(_errorMessage?.ToString())
        End Get
    End Property
    Public ReadOnly Property UserErrorMessage As String
        Get
            If ErrorTypeID = ErrorType.SQLValidation Then
                Return String.Format("The {0} could not be completed:{1}{2}{3}", ProcType.ToString.ToLower, vbNewLine, vbNewLine, ErrorMessage)
            Else
                Return String.Format("The {0} could not be completed:{1}{2}* '{3}' failed to execute{4}{5}", ProcType.ToString.ToLower, vbNewLine, vbNewLine, EventName, vbNewLine, ErrorMessage)
            End If
        End Get
    End Property
    Public ReadOnly Property IsNotValidation As Boolean
        Get
            Return ErrorTypeID <> ErrorType.SQLValidation AndAlso ErrorTypeID <> ErrorType.DALValidation
        End Get
    End Property
    Public ReadOnly Property IsProcedureNotFound As Boolean
        Get
            ' Nullable Equals returns False when ErrorNumber has no value, so a successful call
            ' never reports a missing procedure.
            Return ErrorNumber.Equals(2812)
        End Get
    End Property
    Public ReadOnly Property HasRowVersionValidation As Boolean
        Get
            If _errorMessage Is Nothing Then Return False
            ' Checks the raw stored text rather than the cleaned ErrorMessage.
            Return _errorMessage.Contains("This record has been updated by another user")
        End Get
    End Property
    Public ReadOnly Property HasInformation As Boolean
        Get
            Return Information.Length > 0
        End Get
    End Property
    Public ReadOnly Property InformationString As String
        Get
            Return CleanInformation(Information)
        End Get
    End Property
    Public ReadOnly Property Success As Boolean
        Get
            ' Every failure branch in Finalise sets ErrorNumber, including -1 for DAL validation,
            ' so any recorded failure makes this False.
            Return Not ErrorNumber.HasValue
        End Get
    End Property

    ''' <summary>
    ''' Inputs are checked in priority order: a SqlException wins over a general exception, which
    ''' wins over a validation message. With none of them the result stays successful, and only the
    ''' timing and performance logging apply.
    ''' </summary>
    Friend Sub Finalise(Optional webUserName As String = Nothing, Optional startTimer As Long? = Nothing, Optional validationMessage As String = Nothing, Optional exception As Exception = Nothing, Optional sqlException As SqlClient.SqlException = Nothing)
        If sqlException IsNot Nothing Then
            ' Mono's SqlException.Message repeats every server error after the composed text, so the
            ' text is built from the errors themselves, one per line, as .NET composes Message.
            ErrorMessage = String.Join(vbNewLine, sqlException.Errors.Cast(Of SqlClient.SqlError)().Select(Function(e) e.Message))
            ErrorNumber = sqlException.Number
            ' 50000 is the RAISERROR default for user-raised errors, and a leading "*" marks the
            ' text as a validation message for the user; SqlClient reports -2 for a command
            ' timeout.
            If sqlException.Number = 50000 AndAlso sqlException.Message.StartsWith("*") Then
                ErrorTypeID = ErrorType.SQLValidation
                ErrorTypeName = "SQL Validation"
            ElseIf ErrorNumber = -2 Then
                ErrorTypeID = ErrorType.SQLTimeout
                ErrorTypeName = "SQL Timeout"
            Else
                ErrorTypeID = ErrorType.SQLException
                ErrorTypeName = "SQL Exception"
            End If
        ElseIf exception IsNot Nothing Then
            ErrorMessage = exception.Message
            ErrorNumber = exception.HResult
            ErrorTypeName = "DAL Exception"
            ErrorTypeID = ErrorType.DALException
        ElseIf validationMessage IsNot Nothing Then
            ErrorMessage = validationMessage
            ErrorNumber = -1
            ErrorTypeName = "DAL Validation"
            ErrorTypeID = ErrorType.DALValidation
        End If

        If startTimer IsNot Nothing Then
            ' Ticks are 100-nanosecond units, so a start 25,000,000 ticks earlier gives 2,500 ms,
            ' stored into the Integer? property.
            ExecutionTime = TimeSpan.FromTicks(Date.Now.Ticks - startTimer).TotalMilliseconds
        End If

        ' Results for the error-log procedure itself are never handed to ErrorLog.Save.
        If ProcName = "usp_System_SaveErrorLog" Then
            Exit Sub
        End If

        If ErrorNumber IsNot Nothing Then
            RENNONOR.DataLayer.ErrorLog.Save(Nothing, ErrorNumber, ErrorMessage, ErrorTypeID, EventName, ExecutionTime, ParameterText, webUserName)
        Else
            ' True when a stored-procedure call took at least the threshold. For example, a
            ' threshold of 5 with 6,200 ms gives 6.2 >= 5, so a SQLPerformance entry is saved
            ' unless the procedure is one of the two excluded below.
            Dim isHideSuccess = CommandText Is Nothing AndAlso (ExecutionTime / 1000) >= PerformanceLogThreshold

            If isHideSuccess AndAlso ProcName <> "usp_System_SaveDBWebCacheExpiry" AndAlso ProcName <> "usp_System_SaveEventLog_Notes" Then
                RENNONOR.DataLayer.ErrorLog.Save(Nothing, Nothing, Nothing, ErrorType.SQLPerformance, ProcName, ExecutionTime, ParameterText, webUserName)
            End If
        End If
    End Sub
    Private Function CleanErrorMessage(message As String) As String
        If message Is Nothing Then Return Nothing
        message = message.Replace("Warning: Null value is eliminated by an aggregate or other SET operation.", "")
        message = message.Replace("The statement has been terminated.", "")

        ' Finalise joins SQL errors one per line; doubling the breaks here puts a blank line
        ' between them.
        If ErrorTypeID = ErrorType.SQLException Then message = message.Replace(vbNewLine, vbNewLine + vbNewLine)

        Do While message.StartsWith(vbNewLine)
            message = message.TrimAfter(vbNewLine)
        Loop

        Do While message.EndsWith(vbNewLine)
            message = message.TrimBeforeLast(vbNewLine)
        Loop

        ' Collapses any run of three or more line breaks to two, e.g. four breaks become one blank
        ' line.
        Do While message.Contains(vbNewLine + vbNewLine + vbNewLine)
            message = message.Replace(vbNewLine + vbNewLine + vbNewLine, vbNewLine + vbNewLine)
        Loop

        Return message
    End Function
    Private Function CleanInformation(messageBuilder As StringBuilder) As String
        If messageBuilder Is Nothing Then Return Nothing

        ' StringBuilder.Replace edits the builder itself, so these removals persist in
        ' Information.
        messageBuilder = messageBuilder.Replace("Warning: Null value is eliminated by an aggregate or other SET operation.", "")
        messageBuilder = messageBuilder.Replace("The statement has been terminated.", "")

        Dim message = messageBuilder.ToString

        Do While message.Contains(vbNewLine + vbNewLine + vbNewLine)
            message = message.Replace(vbNewLine + vbNewLine + vbNewLine, vbNewLine + vbNewLine)
        Loop

        Return message
    End Function
End Class
End Namespace
