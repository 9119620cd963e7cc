Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Screens

Namespace Base
    ''' <summary>
    ''' The base of every screen's Configuration (the screen's model). MainForm creates one per
    ''' screen type, keeps it cached and calls, in order: Initialise (on every open, with that
    ''' open's spawn parameters), GetScreenView (once, for the window or dialog), SelectInitialControl,
    ''' ApplyInitialPermissions (once), ShowScreen and PostShowScreen. A screen reports a failure with
    ''' SetAbortAndClose; MainForm then stops opening it and ScreenCriticalError reports it.
    ''' </summary>
    Public MustInherit Class Configuration
        Implements IDisposable

        ''' <summary>
        ''' The screen's Fields, created by the screen on its first Initialise.
        ''' </summary>
        Protected _fields As Object

        Private _screenTitle As String

#Region " Properties "

        Public ReadOnly Property Fields As Object
            Get
                Return _fields
            End Get
        End Property

        ''' <summary>
        ''' The title of the screen's tab. Setting it on a docked screen renames its tab.
        ''' </summary>
        Public Property ScreenTitle As String
            Get
                Return _screenTitle
            End Get
            Set(value As String)
                _screenTitle = value
                If ScreenWindow IsNot Nothing Then ScreenWindow.Text = value
            End Set
        End Property

        ''' <summary>
        ''' The dock window of a screen opened with OpenScreen (Nothing for a dialog).
        ''' </summary>
        Public Property ScreenWindow As ScreenWindow

        ''' <summary>
        ''' The form of a screen opened with OpenDialog (Nothing for a docked screen).
        ''' </summary>
        Public Property DialogForm As DialogForm

        ''' <summary>
        ''' The screen's name (area.kind, e.g. "Login_TwoFactorValidate.Editor"), where the screen
        ''' sets it.
        ''' </summary>
        Public Property ScreenName As String

        Public Property DialogWidth As Integer = 800
        Public Property DialogHeight As Integer = 600

        Public Property LastOpened As Date

        Public Property IsAborted As Boolean = False

        Public Property IsAbortAndClose As Boolean = False
        Public Property AbortErrorType As Integer
        Public Property AbortErrorMessage As String
        Public Property AbortParameterText As String
        Public Property UserAbortErrorMessage As String

        Public Property IsContentShowing As Boolean = False

        ''' <summary>
        ''' The control that gets the focus when the screen is shown; Nothing leaves the focus to
        ''' the tab order.
        ''' </summary>
        Public Property InitialControl As Control

        Public Property HasManualFocus As Boolean = False

        Public Property IsCloseOnSave As Boolean = False
        Public Property IsResetOnSave As Boolean = False

        Public Property HasRowVersionValidation As Boolean = False

        Public Property TabFilterEventTally As New EventTally

#End Region

#Region " Screen lifecycle "

        Public Overridable Sub Initialise(spawnParameters As ISpawnParameters)
        End Sub

        ''' <summary>
        ''' The screen's layout: MainForm puts it in the screen's window or dialog.
        ''' </summary>
        Public Overridable Function GetScreenView() As LayoutPanel
            Return Nothing
        End Function

        Public Overridable Sub ApplyInitialPermissions()
        End Sub

        Public Overridable Sub ShowScreen()
        End Sub

        Public Overridable Sub Refresh()
        End Sub

        ''' <summary>
        ''' Runs once the screen is on view (after drawing has resumed).
        ''' </summary>
        Public Overridable Sub PostShowScreen()
        End Sub

        Public Overridable Sub KeyDown(key As KeyEventArgs)
        End Sub

        Public Overridable Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            End If
        End Sub

        ''' <summary>
        ''' Selects the next tab of the screen (Ctrl+Tab by default).
        ''' </summary>
        Public Overridable Sub SelectNext()
        End Sub

        Public Overridable Sub SelectPrevious()
        End Sub

#End Region

#Region " Abort and close "

        ''' <summary>
        ''' Marks the screen as failed: MainForm stops opening it and ScreenCriticalError reports
        ''' the error. The screens call it as (errorType, message[, parameterText[,
        ''' userErrorMessage]]), as (errorType, message, exception, parameterText, userErrorMessage)
        ''' with the exception possibly left out, and as (errorType, exception); an exception gives
        ''' the message and stack trace that are not passed.
        ''' </summary>
        Public Sub SetAbortAndClose(Optional errorType As Integer = Constants.ErrorType.Exception,
                                    Optional message As Object = Nothing,
                                    Optional parameterText As Object = Nothing,
                                    Optional userErrorMessage As String = Nothing,
                                    Optional lastUserErrorMessage As String = Nothing)
            Dim ex As Exception = TryCast(message, Exception)

            If ex Is Nothing AndAlso Not TypeOf parameterText Is String Then
                ' The five-argument form: the third argument is the exception.
                ex = TryCast(parameterText, Exception)
                parameterText = userErrorMessage
                userErrorMessage = lastUserErrorMessage
            End If

            IsAbortAndClose = True
            AbortErrorType = errorType
            AbortErrorMessage = If(ex IsNot Nothing AndAlso (message Is Nothing OrElse message Is ex), ex.Message, CStr(message))
            AbortParameterText = If(ex IsNot Nothing AndAlso parameterText Is Nothing, ex.StackTrace, CStr(parameterText))
            UserAbortErrorMessage = userErrorMessage
        End Sub

        Public Sub SetAbortAndClose(ex As Exception)
            SetAbortAndClose(Constants.ErrorType.Exception, ex)
        End Sub

        Public Sub ClearAbortAndClose()
            IsAbortAndClose = False
            AbortErrorType = 0
            AbortErrorMessage = Nothing
            AbortParameterText = Nothing
            UserAbortErrorMessage = Nothing
        End Sub

#End Region

        ''' <summary>
        ''' Called when MainForm drops the configuration from its cache: its window or dialog goes
        ''' with it.
        ''' </summary>
        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            If ScreenWindow IsNot Nothing Then
                ScreenWindow.Dispose()
                ScreenWindow = Nothing
            End If

            If DialogForm IsNot Nothing Then
                DialogForm.Dispose()
                DialogForm = Nothing
            End If
        End Sub

    End Class
End Namespace
