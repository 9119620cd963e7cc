' Drives the change-password dialog: it turns key presses and text edits into permission updates,
' checks the three password boxes, and runs the save sequence. Edits set the data binder's dirty
' flag and then recompute which buttons can be used; Save is enabled only when the form is dirty
' and every box has a value. A save first verifies the current password on the server and checks
' the new pair, then saves through the data binder, changes the database login password and
' reconnects with it. Errors in event handlers go to the configuration's abort-and-close state,
' which then brings up the critical-error screen.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers


Namespace DBUserPassword.Editor
Public Class BusinessLogic
    ''' <summary>
    ''' Screen configuration through which every method here reads controls, the data binder and the
    ''' dialog flags.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

	''' <summary>
	''' Maps keys: F7 and F8 move focus backward and forward through tab stops, and F12 and F11
	''' highlight Save and Cancel. Alt+S and Alt+C actually invoke Save and Cancel, but only while
	''' that button's current permission is Enabled, so a shortcut cannot get past the button state.
	''' </summary>
	Public Sub KeyDown(ByVal e As KeyEventArgs)
With _cfg
			If e.KeyCode = Keys.F7 Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
			ElseIf e.KeyCode = Keys.F8 Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
			ElseIf e.KeyCode = Keys.F12 Then
                _cfg.Fields.MainSaveButton.Highlight()
			ElseIf e.Alt And e.KeyCode = Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
			ElseIf e.KeyCode = Keys.F11 Then
				.Fields.MainCancelButton.Highlight()
			ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
			End If
End With
	End Sub

		''' <summary>
		''' Any edit marks the screen dirty and recomputes button permissions. A ScreenDataException
		''' keeps its own error details, and any other exception is recorded as unhandled with its
		''' stack trace. The Finally block shows the critical-error screen whenever abort-and-close
		''' has been set.
		''' </summary>
		Public Sub Confirm_New_PasswordTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.FieldBoundSelfControlledValidation)
				End With
			Catch ex_ScreenData As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex_ScreenData.ErrorType, ex_ScreenData.Message, ex_ScreenData.ParameterText, ex_ScreenData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
			End Try
		End Sub

		''' <summary>
		''' Same dirty-and-refresh handling as the confirm box, here for the current-password box.
		''' </summary>
		Public Sub Enter_Current_PasswordTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.FieldBoundSelfControlledValidation)
				End With
			Catch ex_ScreenData As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex_ScreenData.ErrorType, ex_ScreenData.Message, ex_ScreenData.ParameterText, ex_ScreenData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
			End Try
		End Sub

		''' <summary>
		''' Same dirty-and-refresh handling, here for the new-password box.
		''' </summary>
		Public Sub UserPasswordTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.FieldBoundSelfControlledValidation)
				End With
			Catch ex_ScreenData As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex_ScreenData.ErrorType, ex_ScreenData.Message, ex_ScreenData.ParameterText, ex_ScreenData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
			End Try
		End Sub

		''' <summary>
		''' Last dirty value seen by Main_RefreshControlPermissions, kept so a change in the dirty
		''' flag between calls can be detected.
		''' </summary>
		Private IsDirtyValue As Boolean
		''' <summary>
		''' Recomputes button permissions from the binder's dirty flag and Main_IsValid. For
		''' example, typing into one box makes the form dirty, but while the user name is still
		''' Nothing Main_IsValid returns False, so Save stays Disabled until all four values are
		''' present.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
			Dim checkPermissions As Boolean = True
			Dim enablePermissionType As Security.PermissionType
			Dim disablePermissionType As Security.PermissionType
			With _cfg.Fields
				Dim isCurrentDirty As Boolean = _cfg.DataBinder.IsDirty
				Dim isCurrentValid As Boolean = checkPermissions And Main_IsValid()
				If isCurrentDirty <> IsDirtyValue Then
					' Remembers the new dirty value so the next call compares against it.
					IsDirtyValue = isCurrentDirty
					If isCurrentDirty Then
						enablePermissionType = Security.PermissionType.ReadOnly
						disablePermissionType = Security.PermissionType.Disabled
					Else
						enablePermissionType = Security.PermissionType.Enabled
						disablePermissionType = Security.PermissionType.Enabled
					End If
				End If
				If isCurrentDirty AndAlso isCurrentValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
				End If
				' A clean form restores Cancel's default caption, and a dirty one shows Cancel
				' with C as its Alt mnemonic. Cancel stays enabled either way, so the dialog can
				' always be dismissed.
				If Not isCurrentDirty Then
                    .MainCancelButton.ResetCaption()
				Else
                    .MainCancelButton.Caption = "&Cancel"
				End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
			End With
		End Sub

		''' <summary>
		''' Checks only that user name, new, confirm and current password all hold a value; whether
		''' they match or differ is checked in Main_PreSave_Action at save time.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			With _cfg.Fields
				If .UserNameTextBox.Value Is Nothing Then Return False
				If .Confirm_New_PasswordTextBox.Value Is Nothing Then Return False
				If .Enter_Current_PasswordTextBox.Value Is Nothing Then Return False
				If .UserPasswordTextBox.Value Is Nothing Then Return False
				Return True
			End With
		End Function
''' <summary>
''' Add is set when no user ID is loaded and Edit when one is, so the two flags are always opposite.
''' </summary>
Protected Function GetState() As State
	With _cfg.Fields
		Dim _s As State
		_s = New State(Not .DBUserID.HasValue, .DBUserID.HasValue)
		
		Return _s
	End With
End Function

	''' <summary>
	''' Resets the Save button's permission state and applies it to the control again, with the same
	''' error routing as the edit handlers.
	''' </summary>
	Public Sub RefreshState()
		Try
			With _cfg.Fields
				Dim state As State = GetState()
		
                .MainSaveButton.ControlPermissions.ResetState()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
			End With
		Catch ex_ScreenData As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex_ScreenData.ErrorType, ex_ScreenData.Message, ex_ScreenData.ParameterText, ex_ScreenData.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
		End Try
	End Sub
	''' <summary>
	''' Stops early if Save is not enabled, if the binder's pre-save fails, or if the password
	''' checks fail; otherwise it saves through the binder. With the Configuration defaults, a
	''' successful save sets DialogResult to OK; if neither close-on-save nor reset-on-save is set,
	''' the screen re-initialises for the same user ID instead. The post-save action runs afterwards
	''' in the same call whether the save succeeded or not, and a reset-on-save refresh happens only
	''' after it.
	''' </summary>
	Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
		Dim isTabSuccess As Boolean = True
		Dim checkValidation As Boolean = True
		Dim isMainSaved As Boolean = False

		With _cfg.Fields
			If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Enabled Then Return
			If Not _cfg.DataBinder.Main_PreSave() Then Return
			If Not _cfg.BusinessLogic.Main_PreSave_Action() Then Return
            isTabSuccess = _cfg.DataBinder.Main_Save()
			If isTabSuccess Then isMainSaved = True
			If isTabSuccess And checkValidation Then
				If _cfg.IsCloseOnSave Then
					_cfg.DialogForm.DialogResult = DialogResult.OK
				ElseIf Not _cfg.IsResetOnSave Then
					' Clearing IsInitialised makes Refresh reload the controls and rerun
					' PostInitialise_Action, with the spawn parameters pointing at the saved user.
					_cfg.IsInitialised = False
                    _cfg.SpawnParameters.DBUserID = .DBUserID
					_cfg.Refresh()
				End If

			End If
            _cfg.BusinessLogic.Main_PostSave_Action(isTabSuccess)
            If isTabSuccess And checkValidation Then
                If _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
        End With
    End Sub

	Public Sub CancelButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields

			' Returns Cancel as the dialog result without saving anything.
			_cfg.DialogForm.DialogResult = DialogResult.Cancel
		End With
	End Sub

    ''' <summary>
    ''' Labels the current-password box for a temporary password when the signed-in user has one.
    ''' Configuration.Refresh runs this only while the screen is not initialised, which includes the
    ''' first show and a re-initialising save.
    ''' </summary>
    Friend Sub PostInitialise_Action()
        With _cfg.Fields

            If WFSV.CurrentUser.IsTemporaryPassword Then
                .Enter_Current_PasswordTextBox_Label.Caption = "Enter Temporary Password: *"
            Else
                .Enter_Current_PasswordTextBox_Label.Caption = "Enter Current Password: *"
            End If
        End With
    End Sub

    ''' <summary>
    ''' The server check runs first, so the mismatch and same-password messages appear only once the
    ''' current password is accepted. Each failure shows a message and returns False, which stops
    ''' MainSaveButton_Click before anything is saved.
    ''' </summary>
    Friend Function Main_PreSave_Action() As Boolean
        With _cfg.Fields
            Dim password_checkResponse As ProcResult =
                    RENNONOR.DataLayer.DBUser_CheckPassword.Execute _
                            (.DBUserID,
                             .Enter_Current_PasswordTextBox.Value,
                             Nothing)
            ' A failed call is logged only when it is not a validation failure, but the user sees
            ' the same generic message either way.
            If Not password_checkResponse.Success Then
                If password_checkResponse.IsNotValidation Then
                    MainForm.LogScreenProcResultError(password_checkResponse)
                End If
                MessageBoxHelper.ShowOK("An error occurred while attempting to check the password", False)
                Return False
            End If
            ' The check must return at least 1; for example, a return of 0, or no value at all,
            ' means the current password did not match.
            If Not password_checkResponse.ReturnValue.HasValue OrElse password_checkResponse.ReturnValue < 1 Then
                MessageBoxHelper.ShowOK("The current password is incorrect", False)
                Return False
            End If
            If .UserPasswordTextBox.Value <> .Confirm_New_PasswordTextBox.Value Then
                MessageBoxHelper.ShowOK("The passwords you entered do not match", False)
                Return False
            End If
            If .UserPasswordTextBox.Value = .Enter_Current_PasswordTextBox.Value Then
                MessageBoxHelper.ShowOK("The new password must be different from the current password", False)
                Return False
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Runs after the binder save; after a failed save it does nothing and returns True. Otherwise
    ''' it changes the login password, closes the open connection and reconnects with the new
    ''' password, so the rest of the session runs under the changed credentials. A failure in either
    ''' step logs the user out with a message.
    ''' </summary>
    Friend Function Main_PostSave_Action(isTabSuccess As Boolean) As Boolean
        With _cfg.Fields
            If Not isTabSuccess Then Return True

            ' The login is the application namespace, an underscore, then the user name; for
            ' example, namespace APP and user user1 give APP_user1.
            Dim loginName As String = RENNONOR.AppNamespace + "_" + .UserNameTextBox.Value
            ' The confirm value equals the new-password value here because Main_PreSave_Action
            ' already rejected any mismatch.
            Dim newPassword As String = .Confirm_New_PasswordTextBox.Value
            Dim oldPassword As String = .Enter_Current_PasswordTextBox.Value

            Dim changePasswordResponse As Common.Structures.JobHelperResult = ChangeUserPassword(loginName, newPassword, oldPassword)
            If Not changePasswordResponse.IsCriticalError Then

                RENNONOR.DataLayer.CloseConn()
                ' Reconnects to the same server and database as the current application
                ' credentials.
                If Not RENNONOR.DataLayer.OpenConn(RENNONOR.DataLayer.DBConnection.AppDbCredentials.Server, RENNONOR.DataLayer.DBConnection.AppDbCredentials.Database, loginName, newPassword) Then
                    MainForm.PerformLogOut("An error occurred while attempting to log in with the new password. The application will now close.")
                    Return False
                End If

                ' Clearing the flag makes the label show the current-password wording the next
                ' time PostInitialise_Action runs.
                WFSV.CurrentUser.IsTemporaryPassword = False

                MessageBoxHelper.ShowOK("Your Password has been successfully changed", False)
            Else
                MainForm.PerformLogOut("An error occurred while updating the password: " & changePasswordResponse.CriticalErrorMessage)
                Return False
            End If
            Return True
        End With
    End Function

    ''' <summary>
    ''' On non-Azure databases this issues ALTER LOGIN with OLD_PASSWORD, so the server itself also
    ''' rejects a wrong current password; on Azure it does nothing. It returns Nothing on success
    ''' and on Azure, and returns a result carrying the user error message when the command fails.
    ''' </summary>
    Private Function ChangeUserPassword(ByVal loginName As String, ByVal newPassword As String, ByVal oldPassword As String) As Common.Structures.JobHelperResult
        If Not RENNONOR.DataLayer.IsAzure Then
            ' The login name sits inside square brackets, so each ] is doubled, and each password
            ' sits inside an N'...' literal, so each ' is doubled; for example, a password O'k
            ' becomes N'O''k'.
            Dim alterUserResults As ProcResult = RENNONOR.DataLayer.ExecuteSqlCommand(String.Format("ALTER LOGIN [{0}] WITH PASSWORD = N'{1}' OLD_PASSWORD=N'{2}'", Replace(loginName, "]", "]]"), Replace(newPassword, "'", "''"), Replace(oldPassword, "'", "''")), Nothing, True)
            If Not alterUserResults.Success Then
                If alterUserResults.IsNotValidation Then
                    MainForm.LogScreenProcResultError(alterUserResults)
                End If
                Return New Common.Structures.JobHelperResult With {.CriticalErrorMessage = alterUserResults.UserErrorMessage}
            End If
        End If
        Return Nothing
    End Function
End Class
End Namespace
