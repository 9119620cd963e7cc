' Runs a user-record editor dialog: keyboard shortcuts, change tracking, validation, button
' permissions, and the save, cancel and delete actions. Every member works through the shared
' Configuration in _cfg, which exposes the screen's fields, its DataBinder, the dialog form and
' this object again as BusinessLogic. Each field-change handler sets DataBinder.IsDirty and then
' calls Main_RefreshControlPermissions, which uses Main_IsValid to decide whether Save is usable.
' A save runs DataBinder.Main_PreSave, then Main_PreSave_Action, then DataBinder.Main_Save, then
' closes or reloads the screen and calls PostSave. Handler errors become an abort-and-close state
' on _cfg, which is reported through MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL
Namespace DBUser.Editor
    Public Class BusinessLogic

        ''' <summary>
        ''' Shared screen context set once in the constructor; every method reads fields, binder and
        ''' dialog state through it, so it must not be Nothing.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#Region " KeyDown "

        ''' <summary>
        ''' Maps function keys and Alt shortcuts to focus movement and to the Save and Cancel
        ''' buttons; keys not listed here are left alone.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            With _cfg
                If e.KeyCode = Keys.F7 Then
                    ' The second argument picks the direction: False moves focus back from the
                    ' active control, and True on F8 moves it forward.
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    ' F12 and F11 only call Highlight on the buttons; they do not save or cancel.
                    ' Alt+S and Alt+C below are the keys that run the actions.
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    With .Fields.MainSaveButton
                        ' The shortcut obeys the same permission as the button, so Alt+S does
                        ' nothing while Save is not Editable, for example when nothing has
                        ' changed.
                        If .ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                            ' Selecting the button first moves focus off the field being edited
                            ' before the save logic runs.
                            .Select()
                            ' The click handlers ignore sender and e, so Nothing is passed for
                            ' both.
                            _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    End With
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    With .Fields.MainCancelButton
                        If .ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                            .Select()
                            ' Alt+C matches the "&Cancel" caption that
                            ' Main_RefreshControlPermissions sets while the record is dirty.
                            _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End With
                End If
            End With
        End Sub

#End Region

#Region " Events section "

        ''' <summary>
        ''' Every field-change handler below follows one pattern: mark the record dirty, then
        ''' recompute button permissions so Save turns on once the required fields are filled.
        ''' </summary>
        Public Sub DisplayNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unknown)
                End With
            Catch ex As Structures.ScreenDataException
                ' A ScreenDataException carries its own error type and user message, so those are
                ' passed on unchanged.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception is logged under the generic unhandled-error code with its
                ' stack trace.
                _cfg.SetAbortAndClose(MessageHelper.ERROR_MAIN_UNHANDLED_EXCEPTION, ex.Message, ex.StackTrace)
            Finally
                ' This runs on every exit path, so an abort flag already set on _cfg before this
                ' handler ran is also reported here.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\DBUser\DBUser.Editor\BusinessLogic.vb", "DisplayNameTextBox_TextChanged")
                End If
            End Try
        End Sub

        Public Sub EmailAddressTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unknown)
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MessageHelper.ERROR_MAIN_UNHANDLED_EXCEPTION, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\DBUser\DBUser.Editor\BusinessLogic.vb", "EmailAddressTextBox_TextChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The check-box handlers count a toggle as an edit even when the value is toggled back;
        ''' IsDirty stays True until something else clears it.
        ''' </summary>
        Public Sub IsActiveCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unknown)
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MessageHelper.ERROR_MAIN_UNHANDLED_EXCEPTION, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\DBUser\DBUser.Editor\BusinessLogic.vb", "IsActiveCheckBox_ToggleStateChanged")
                End If
            End Try
        End Sub

        Public Sub IsTestSystemUserCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unknown)
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MessageHelper.ERROR_MAIN_UNHANDLED_EXCEPTION, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\DBUser\DBUser.Editor\BusinessLogic.vb", "IsTestSystemUserCheckBox_ToggleStateChanged")
                End If
            End Try
        End Sub

        Public Sub OfficePhoneTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unknown)
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MessageHelper.ERROR_MAIN_UNHANDLED_EXCEPTION, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\DBUser\DBUser.Editor\BusinessLogic.vb", "OfficePhoneTextBox_TextChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' For the combo boxes only a change of selected value marks the record dirty.
        ''' </summary>
        Public Sub TeamRoleIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unknown)
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MessageHelper.ERROR_MAIN_UNHANDLED_EXCEPTION, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\DBUser\DBUser.Editor\BusinessLogic.vb", "TeamRoleIDComboBox_SelectedValueChanged")
                End If
            End Try
        End Sub

        Public Sub UserInitialsTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unknown)
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MessageHelper.ERROR_MAIN_UNHANDLED_EXCEPTION, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\DBUser\DBUser.Editor\BusinessLogic.vb", "UserInitialsTextBox_TextChanged")
                End If
            End Try
        End Sub

        Public Sub UserNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unknown)
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MessageHelper.ERROR_MAIN_UNHANDLED_EXCEPTION, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\DBUser\DBUser.Editor\BusinessLogic.vb", "UserNameTextBox_TextChanged")
                End If
            End Try
        End Sub

        Public Sub UserRoleIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unknown)
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MessageHelper.ERROR_MAIN_UNHANDLED_EXCEPTION, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\DBUser\DBUser.Editor\BusinessLogic.vb", "UserRoleIDComboBox_SelectedValueChanged")
                End If
            End Try
        End Sub

        Public Sub UserSignatureTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unknown)
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MessageHelper.ERROR_MAIN_UNHANDLED_EXCEPTION, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\DBUser\DBUser.Editor\BusinessLogic.vb", "UserSignatureTextBox_TextChanged")
                End If
            End Try
        End Sub
#End Region

#Region " RefreshControlPermissions "

        Private lastIsDirty As Boolean


        ''' <summary>
        ''' Recomputes Save, Cancel and Delete permissions from the current dirty flag, Main_IsValid
        ''' and whether DBUserID is set. It does not reset any flag, so calling it repeatedly with
        ''' the same state gives the same result.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            Dim isValid As Boolean = True
            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                ' Validation runs on every call, even when the record is clean, because its result
                ' is needed only in the dirty branch below.
                isValid = isValid And Me.Main_IsValid()
                Dim buttonEditPermission, buttonDeletePermission As PermissionType
                ' lastIsDirty keeps the dirty state from the previous call, so this block runs only when
                ' IsDirty changes between refreshes.
                If isDirty <> lastIsDirty Then
                    lastIsDirty = isDirty
                    If isDirty Then
                        buttonEditPermission = PermissionType.ReadOnly
                        buttonDeletePermission = PermissionType.None
                    Else
                        buttonEditPermission = PermissionType.Editable
                        buttonDeletePermission = PermissionType.Editable
                    End If
                End If
                ' Save is usable only when there are unsaved changes and all required fields are
                ' present. Clean gives None; dirty and invalid gives None; dirty and valid gives
                ' Editable.
                If Not isDirty Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.None
                Else
                    If isValid Then
                        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                    Else
                        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.None
                    End If
                End If
                ' While clean, the Cancel button keeps its default caption. Once dirty it reads
                ' "&Cancel", whose ampersand makes Alt+C its mnemonic.
                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Cancel stays Editable in every state, so the dialog can always be left.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                ' Delete is offered only for a record that already has an ID; an unsaved new user
                ' cannot be deleted.
                If .DBUserID.HasValue Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.None
                End If
            End With
        End Sub

#End Region

#Region " IsValid "

        ''' <summary>
        ''' Checks the required fields in order and returns False at the first missing one: display
        ''' name, email, initials, user name, then user role. Office phone, signature, team role and
        ''' the two check boxes are not checked.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                If .DisplayNameTextBox.Value Is Nothing Then
                    Return False
                End If
                If .EmailAddressTextBox.Value Is Nothing Then
                    Return False
                End If
                If .UserInitialsTextBox.Value Is Nothing Then
                    Return False
                End If
                If .UserNameTextBox.Value Is Nothing Then
                    Return False
                End If
                ' The role combo must hold a selected value; an empty selection makes the record
                ' invalid even when every text field is filled.
                If Not .UserRoleIDComboBox.SelectedValue.HasValue Then
                    Return False
                End If
                Return True
            End With
        End Function

#End Region

#Region " Initialise Screen "

        ''' <summary>
        ''' Builds the screen state from DBUserID alone: one flag is set when there is no ID yet and
        ''' the other when an ID exists, so exactly one of the two is True.
        ''' </summary>
        Protected Function GetState() As State
            Dim currentState As State
            With _cfg.Fields
                currentState = New State(Not .DBUserID.HasValue, .DBUserID.HasValue)

            End With
            Return currentState
        End Function

        ''' <summary>
        ''' Re-applies state-based permissions to the Save, Delete and user-name controls; call it
        ''' after DBUserID changes so the state matches the loaded record.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    Dim currentState As State = GetState()

                    ' Each control's state permission is reset before it is set again, so a
                    ' read-only flag left over from an earlier record does not carry into a new
                    ' one.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .UserNameTextBox.ControlPermissions.ResetState()
                    ' For an existing user the user name becomes read-only; it can be typed only
                    ' while creating a new user.
                    If currentState.Edit Then
                        .UserNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    ' ApplyPermissionType runs only after every state change, so each control
                    ' shows its final permission.
                    .UserNameTextBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MessageHelper.ERROR_MAIN_UNHANDLED_EXCEPTION, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\DBUser\DBUser.Editor\BusinessLogic.vb", "RefreshState")
                End If
            End Try
        End Sub

#End Region

#Region " Main Buttons "

        ''' <summary>
        ''' Save pipeline: any failing gate exits without saving or changing the screen, and after a
        ''' successful save the dialog closes or reloads, then PostSave runs.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim restoreCursor As Boolean = True
            Dim updateScreenState As Boolean = True
            Dim postSaveNeeded As Boolean = False
            With _cfg.Fields
                ' Clicks from Alt+S and from the button both pass this check, so a save never
                ' starts while the button is not Editable.
                If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                    Exit Sub
                End If
                ' The binder's pre-save runs before the email confirmation in Main_PreSave_Action;
                ' if either returns False, no data is written.
                If Not _cfg.DataBinder.Main_PreSave() Then
                    Exit Sub
                End If
                If Not _cfg.BusinessLogic.Main_PreSave_Action() Then
                    Exit Sub
                End If
                ' Main_Save's result decides everything after it; on False the dialog stays open,
                ' nothing is reloaded, and PostSave is skipped.
                restoreCursor = _cfg.DataBinder.Main_Save()
                If restoreCursor Then
                    postSaveNeeded = True
                End If
                If restoreCursor And updateScreenState Then
                    ' With close-on-save the dialog result is set to OK and no reload happens in
                    ' this branch.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    Else
                        ' Unless reset-on-save is set, the saved ID goes into SpawnParameters
                        ' before Refresh, so a newly created user reloads as an existing record
                        ' with its new ID.
                        If Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.SpawnParameters.DBUserID = .DBUserID
                            _cfg.Refresh()
                        End If
                    End If
                End If
                ' PostSave runs after the close or reload above, so it reads the fields as they
                ' stand after that step.
                If postSaveNeeded Then
                    _cfg.BusinessLogic.PostSave()
                End If
                ' Reset-on-save reloads without carrying the saved ID, so the screen starts over
                ' empty for another entry.
                If restoreCursor And updateScreenState AndAlso _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Sets the dialog result straight away, with no prompt about unsaved changes.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
            End With
        End Sub

        ''' <summary>
        ''' Asks for confirmation, then deletes through the binder. The dialog closes with OK only
        ''' if the delete succeeds; on No or on failure it stays open.
        ''' </summary>
        Public Sub DeleteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Dim dlgRes As DialogResult = MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)
                If dlgRes = DialogResult.Yes Then
                    Dim deleteOk As Boolean = False
                    deleteOk = _cfg.DataBinder.Delete()
                    If deleteOk Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    End If
                End If
            End With
        End Sub

#End Region

        ''' <summary>
        ''' Shows the "user added" notice only for a newly created user; when PrevDBUserID has a
        ''' value the record already existed, so it returns True without a message.
        ''' </summary>
        Friend Function PostSave() As Boolean
            With _cfg.Fields
                If .PrevDBUserID.HasValue Then
                    Return True
                End If
                Dim success As Boolean = True
                If success Then
                    ' The user row is read again by DBUserID to get ISVERIFIED. A null flag counts
                    ' as False, so an unverified or unknown user gets "verify their email address
                    ' and set their password", while a verified one gets just "set their
                    ' password".
                    MessageBoxHelper.ShowOK(String.Format("The user '{0}' has been added.{1}{2}" _
                        & "The user will receive an email containing instructions on how to {3}set their password.", .DisplayNameTextBox.Value, vbNewLine, vbNewLine,
                        If(GeneralHelpers.SafeRows(RENNONOR.DataLayer.DBUser.Get(.DBUserID).Data, 0).Field(Of Boolean?)(Silos.DBUser.Fields.ISVERIFIED).GetValueOrDefault(), "", "verify their email address and ")), False)
                End If
                Return success
            End With
        End Function

        ''' <summary>
        ''' Returns False to stop the save only when the user cancels the email-change prompt; in
        ''' every other case it returns True.
        ''' </summary>
        Public Function Main_PreSave_Action() As Boolean
            With _cfg.Fields
                Dim emailCheck As Boolean? = .IsWebUser
                ' A worked mapping: IsWebUser False gives False; no email address gives False; an
                ' email with IsWebUser True gives True; an email with IsWebUser unset gives
                ' Nothing.
                Dim emailValue As Boolean? = If(emailCheck.HasValue AndAlso Not emailCheck.Value, False, If(.EmailAddressTextBox.Value IsNot Nothing, emailCheck, False))
                ' Handle nulls for when the IsWebUser flag is set to false... We want to ignore the email address handling in this case.
                ' If the user has changed their email address, advise the user accordingly
                If Not emailValue.HasValue OrElse emailValue.Value Then
                    ' The prompt appears only when emailValue is True, meaning a web user whose
                    ' email differs from PrevEmailAddress. A Nothing value passes the outer test
                    ' but fails HasValue here, so it falls through to True.
                    If .PrevEmailAddress <> .EmailAddressTextBox.Value AndAlso emailValue.HasValue Then
                        Dim dlgRes As DialogResult = MessageBoxHelper.ShowOKCancel("Are you sure you want to change this user's email address? The user will be sent an email asking them to verify the new address.")
                        ' OK lets the save continue; Cancel returns False, and
                        ' MainSaveButton_Click then exits before Main_Save.
                        Return dlgRes = Windows.Forms.DialogResult.OK
                    End If
                End If
                Return True
            End With
        End Function

    End Class
End Namespace
