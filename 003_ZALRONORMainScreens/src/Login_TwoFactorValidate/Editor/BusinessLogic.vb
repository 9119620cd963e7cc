' Handles input for a two-factor access-code dialog: keyboard shortcuts, edit tracking, button
' permissions, and closing the dialog with OK or Cancel. Configuration calls PostInitialise_Action
' before the first initialisation completes, then calls Main_RefreshControlPermissions on every
' refresh. The edit handlers set DataBinder.IsDirty and re-run that permission refresh, so
' Continue becomes clickable only once a code has been entered. Each event handler turns an
' exception into the configuration's abort-and-close state, then reports a critical error through
' the main form.
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Controls.Buttons

Namespace Login_TwoFactorValidate.Editor
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Holds the dirty flag from the previous permission refresh, so the modal and read-only
        ''' access values are recomputed only when dirtiness has changed since then.
        ''' </summary>
        Private lastStateIsDirty As Boolean

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' F7 and F8 move focus back and forward, and F12 and F11 highlight Save and Cancel. Alt+S
        ''' and Alt+C select and click those buttons, but only while the button has ReadWrite
        ''' permission.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try

                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(.Screen.ActiveControl, False)

                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(.Screen.ActiveControl, True)

                    ElseIf e.KeyCode = Keys.F12 Then
                        .Fields.MainSaveButton.Highlight()

                    ElseIf (e.Alt And e.KeyCode = Keys.S) Then
                        ' This repeats the guard inside MainSaveButton_Click, so the shortcut
                        ' cannot fire Save while the button is disabled.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If

                    ElseIf e.KeyCode = Keys.F11 Then
                        .Fields.MainCancelButton.Highlight()

                    ElseIf (e.Alt And e.KeyCode = Keys.C) Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With

            Catch scrEx As ZALRONOR.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, Nothing, ex)

            Finally

                ' Runs even after a caught exception, so an abort flag set by either catch block
                ' always reaches the critical-error path.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Any change to the code marks the screen dirty and re-evaluates permissions, which
        ''' enables Continue once the text box holds a value.
        ''' </summary>
        Public Sub AccessCodeTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ControlExit)
                End With

            Catch scrEx As ZALRONOR.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, Nothing, ex)

            Finally

                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Toggling trust-device counts as an edit in the same way, so Continue's state is
        ''' recomputed.
        ''' </summary>
        Public Sub IsTrustDeviceCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ControlExit)
                End With

            Catch scrEx As ZALRONOR.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, Nothing, ex)

            Finally

                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Save gets ReadWrite only when the screen is both dirty and valid, and Read otherwise.
        ''' For example, after the user types "1" the flag IsDirty is True and Value is set, so Save
        ''' becomes ReadWrite. After RefreshControls clears IsDirty, Save drops back to Read. Cancel
        ''' is always left ReadWrite.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            Dim modalAccess, readOnlyAccess As PermissionType

            With _cfg.Fields

                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

                Dim isValid As Boolean = True

                If Not Me.Main_IsValid() Then
                    isValid = False
                End If

                ' The empty branch means nothing changes when dirtiness matches the previous call.
                If (isDirty = lastStateIsDirty) Then
                Else
                    lastStateIsDirty = isDirty

                    ' Dirty gives Hidden modal access and Read for read-only access. Clean gives
                    ' ReadWrite for both.
                    If isDirty Then
                        modalAccess = PermissionType.Hidden
                        readOnlyAccess = PermissionType.Read
                    Else
                        modalAccess = PermissionType.ReadWrite
                        readOnlyAccess = PermissionType.ReadWrite
                    End If

                End If

                If isDirty AndAlso isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Read

                End If

                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite

            End With

        End Sub

        ''' <summary>
        ''' Only a missing value fails this check. Length is capped separately by MaxLength in
        ''' PostInitialise_Action.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                If .AccessCodeTextBox.Value Is Nothing Then Return False
                Return True
            End With
        End Function

        ''' <summary>
        ''' Exits unless Save currently has ReadWrite permission. With IsCloseOnSave, the default,
        ''' it sets DialogResult OK, which ends the form when shown as a dialog. Otherwise it clears
        ''' IsInitialised and calls Refresh, which reloads fields from the spawn parameters and
        ''' reruns the post-initialise setup. The first block refreshes when neither close nor reset
        ''' applies. The second block refreshes when reset applies.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            Dim isValid As Boolean = True
            Dim lastStateEntryIsValid As Boolean = True
            Dim isSaved As Boolean = False

            With _cfg.Fields

                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.ReadWrite Then Exit Sub

                isValid = True

                isSaved = True

                If isValid And lastStateEntryIsValid Then

                    If _cfg.IsCloseOnSave Then
                        DirectCast(_cfg.DialogForm, Form).DialogResult = DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If

                If isValid And lastStateEntryIsValid Then
                    If _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If

            End With

        End Sub

        ''' <summary>
        ''' Setting DialogResult to Cancel closes a modally shown form. This is the Back button.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                DirectCast(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel
            End With
        End Sub

        ''' <summary>
        ''' Runs on each uninitialised Refresh. Removing the handler before adding it keeps exactly
        ''' one Enter-key subscription however many times this runs.
        ''' </summary>
        Friend Sub PostInitialise_Action()

            With _cfg.Fields

                RemoveHandler .AccessCodeTextBox.EnterKeyPressed, AddressOf _cfg.BusinessLogic.MainSaveButton_Click
                AddHandler .AccessCodeTextBox.EnterKeyPressed, AddressOf _cfg.BusinessLogic.MainSaveButton_Click

                _cfg.InitialControl = .AccessCodeTextBox
                ' Codes are six characters at most, which matches the six-digit emailed code.
                .AccessCodeTextBox.MaxLength = 6

                ' Authenticator users are pointed at their app. Everyone else is told a code was
                ' emailed to the masked address.
                If .TwoFactorTypeID = ZALRONOR.Common.DAL.Constants.Enums.TwoFactorType.Authenticator_App Then
                    Dim topText1 As String = $"We have a sent an email to {.MaskedEmailAddress} with instructions on how to set up your Authenticator app."
                    Dim topText2 As String = "Please enter the code shown in your authenticator app."

                    ' The first line, which mentions setup instructions, appears only when the
                    ' spawn parameters request it. Otherwise it is blanked.
                    If .IsAppSetupTextVisible Then
                        .TopText1_Label.Caption = topText1
                        .TopText2_Label.Caption = topText2
                    Else
                        .TopText1_Label.Caption = Nothing
                        .TopText2_Label.Caption = topText2
                    End If
                Else
                    .TopText1_Label.Caption = $"We have a sent a 6-digit code to {.MaskedEmailAddress}. It may take a few minutes to arrive."
                    .TopText2_Label.Caption = "If your code does not arrive, please check your junk folder, or click Back to try again."
                End If

                ' For example, 1 gives "Trust this device for 1 day?:" and 30 gives "Trust this
                ' device for 30 days?:".
                .IsTrustDeviceCheckBox_Label.Caption = $"Trust this device for {.TwoFactorExpiryDays} {If(.TwoFactorExpiryDays = 1, "day", "days")}?:"

            End With

        End Sub

    End Class
End Namespace
