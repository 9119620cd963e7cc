' Handles keyboard shortcuts, dirty tracking, button permissions and the save and cancel flow for
' the product option editor, working through the shared Configuration's fields, data binder and
' dialog form. Typing in the name box marks the binder dirty and calls
' Main_RefreshControlPermissions. That method uses Main_IsValid to decide whether Save gets Full
' permission. Both the shortcut keys and the button clicks go through MainSaveButton_Click and
' CancelButton_Click. Failures in the event handlers are recorded with SetAbortAndClose and then
' passed to MainForm.ScreenCriticalError.
Option Infer Off

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Constants

Namespace ProductOption.Editor
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' The plain function keys are tested before the Alt combinations. `e.Alt And e.KeyCode =
        ''' Keys.S` compares first, so it means Alt held and the key is S.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            With _cfg
                If e.KeyCode = Keys.F7 Then
                    ' F7 passes False and F8 passes True as the direction flag, both starting from
                    ' the screen's active control.
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' Alt+S saves only when the Save button currently has Full permission. It
                    ' selects the button first and then runs the same click handler with Nothing
                    ' for both arguments.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If

            End With

        End Sub

        ''' <summary>
        ''' Any text change counts as an edit, so the binder is marked dirty even if the text ends
        ''' up unchanged.
        ''' </summary>
        Public Sub ProductOptionNameTextBox_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException brings its own error type and user message. Any other
                ' exception is logged as ScreenUnhandledError with its stack trace.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' The Finally block runs after either path, so the critical-error screen is shown
                ' whenever the abort flag is set.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

            ' A Static local keeps the last dirty value seen between calls.
            Static previousIsDirty As Boolean
            Dim formStateChanged As Boolean = True
            Dim screenSaveAuthorisationType As RalnoRo.WinForms.Security.PermissionType
            Dim screenCancelAuthorisationType As RalnoRo.WinForms.Security.PermissionType

            With _cfg.Fields

                Dim blnIsDirty As Boolean = _cfg.DataBinder.IsDirty
                ' formStateChanged is always True here, so blnSaveEnabled is just the result of
                ' Main_IsValid.
                Dim blnSaveEnabled As Boolean = formStateChanged And Main_IsValid()

                If blnIsDirty <> previousIsDirty Then
                    previousIsDirty = blnIsDirty
                    If blnIsDirty Then
                        screenSaveAuthorisationType = RalnoRo.WinForms.Security.PermissionType.Add
                        screenCancelAuthorisationType = RalnoRo.WinForms.Security.PermissionType.Cancel
                    Else
                        screenSaveAuthorisationType = RalnoRo.WinForms.Security.PermissionType.Full
                        screenCancelAuthorisationType = RalnoRo.WinForms.Security.PermissionType.Full
                    End If
                End If

                ' Save is enabled (Full) only when the form is both dirty and valid. For example,
                ' a dirty form with no ProductID gets Cancel, which leaves Save unusable.
                If blnIsDirty AndAlso blnSaveEnabled Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Cancel
                End If

                ' While there are edits the button reads "&Cancel", and with none it returns to
                ' its own caption. Either way the button always keeps Full permission.
                If Not blnIsDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If

                .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

            End With

        End Sub

        ''' <summary>
        ''' The form is valid only when a ProductID is set and the name box's Value is not Nothing.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            With _cfg.Fields

                If Not .ProductID.HasValue Then Return False

                If .ProductOptionNameTextBox.Value Is Nothing Then Return False

                Return True

            End With

        End Function

        Protected Function GetState() As State
            With _cfg.Fields
                ' The first argument is True when there is no ProductOptionID and the second when
                ' there is one, so exactly one of them is True.
                Return New State(Not .ProductOptionID.HasValue, .ProductOptionID.HasValue)
            End With
        End Function

        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    Dim currentState = GetState()

                    ' The save button's permission state is reset before the permission type is
                    ' applied again.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub


#Region "Main, Grid and Tab Grid Events"

        ''' <summary>
        ''' The save runs in three steps: a permission check, the screen-specific presave, then
        ''' Main_Save. A False result from either of the last two stops the flow.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim blnAbort As Boolean = True
            Dim blnHasFocus As Boolean = True
            Dim blnControlClicked As Boolean = False
            With _cfg.Fields

                ' Fatal error
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> RalnoRo.WinForms.Security.PermissionType.Full Then Exit Sub

                ' Perform the screen specific presave
                If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

                ' Save the main view, capturing the abort condition
                blnAbort = Not _cfg.DataBinder.Main_Save()
                ' Main_Save returns True when the save succeeded.
                If blnAbort Then
                    blnControlClicked = True
                End If

                ' After a successful save with IsCloseOnSave set, the dialog result becomes OK.
                ' Without it, the screen is marked uninitialised and refreshed here only if
                ' IsResetOnSave is off.
                If Not blnAbort And blnHasFocus Then
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                    Else
                        If Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If

                ' With IsResetOnSave on, the refresh happens here instead. A successful save
                ' therefore refreshes once whether or not reset-on-save is set, and still
                ' refreshes when close-on-save and reset-on-save are both set.
                If Not blnAbort And blnHasFocus AndAlso _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If

            End With
        End Sub

        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Cancel hands the Cancel result to the dialog form without checking the dirty
                ' flag.
                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
            End With
        End Sub

#End Region

    End Class

End Namespace
