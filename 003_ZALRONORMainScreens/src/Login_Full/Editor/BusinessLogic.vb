Option Explicit On

Imports ZALRONOR.Common
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants


Namespace Login_Full.Editor
Public Class BusinessLogic

	Private ReadOnly _cfg As Configuration

	Public Sub New(ByVal config As Configuration)
		_cfg = config
	End Sub

	Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

		With _cfg
			If e.KeyCode = Keys.F7 Then
				'Select previous control
				_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
			ElseIf e.KeyCode = Keys.F8 Then
				'Select next control
				_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
			ElseIf e.KeyCode = Keys.F12 Then
				'Highlight button for keyboard interaction
				_cfg.Fields.MainSaveButton.Highlight()
			ElseIf e.Alt And e.KeyCode = Keys.S Then
				' The shortcut does nothing unless Save currently has full access. Select moves
				' focus onto the button before the click handler runs.
				If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.FullAccess Then
					'Trigger click event of button
					.Fields.MainSaveButton.Select()
					.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
				End If
			ElseIf e.KeyCode = Keys.F11 Then
				'Highlight button for keyboard interaction
				_cfg.Fields.MainCancelButton.Highlight()
			ElseIf e.Alt And e.KeyCode = Keys.C Then
				'Trigger click event of button
				If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.FullAccess Then
					.Fields.MainCancelButton.Select()
					.BusinessLogic.CancelButton_Click(Nothing, Nothing)
				End If
			End If

		End With

	End Sub

	Public Sub DatabaseNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		If _cfg.IsInitialised Then
			Try
				With _cfg.Fields
					' With manual focus on, text changes raised while the screen does not hold
					' focus are not pushed to the bound class. Exit Sub still runs the Finally
					' block.
					If _cfg.HasManualFocus AndAlso _cfg.Screen.ContainsFocus = False Then
						Exit Sub
					End If

					_cfg.DataBinder.SynchroniseControlsBoundToClass()		' Forces synchronisation to the class

				End With
			Catch ex As Structures.ScreenDataException
				' A screen data exception carries its own error type and user message. Any other
				' exception is recorded as an unhandled screen error with its stack trace.
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

			Finally
				' This runs on every path, so an abort flag already set before this handler is
				' also reported.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Login_Full\Login_Full.Editor\BusinessLogic.vb", "DatabaseNameTextBox_TextChanged")
				End If
			End Try
		End If
	End Sub

	Public Sub PasswordNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		If _cfg.IsInitialised Then
			Try
				With _cfg.Fields
					If _cfg.HasManualFocus AndAlso _cfg.Screen.ContainsFocus = False Then
						Exit Sub
					End If

					_cfg.DataBinder.SynchroniseControlsBoundToClass()		' Forces synchronisation to the class

				End With
			Catch ex As Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Login_Full\Login_Full.Editor\BusinessLogic.vb", "PasswordNameTextBox_TextChanged")
				End If
			End Try
		End If
	End Sub

	Public Sub ServerNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		If _cfg.IsInitialised Then
			Try
				With _cfg.Fields
					If _cfg.HasManualFocus AndAlso _cfg.Screen.ContainsFocus = False Then
						Exit Sub
					End If

					_cfg.DataBinder.SynchroniseControlsBoundToClass()		' Forces synchronisation to the class

				End With
			Catch ex As Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Login_Full\Login_Full.Editor\BusinessLogic.vb", "ServerNameTextBox_TextChanged")
				End If
			End Try
		End If
	End Sub

	Public Sub UserNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		If _cfg.IsInitialised Then
			Try
				With _cfg.Fields
					If _cfg.HasManualFocus AndAlso _cfg.Screen.ContainsFocus = False Then
						Exit Sub
					End If

					_cfg.DataBinder.SynchroniseControlsBoundToClass()		' Forces synchronisation to the class

				End With
			Catch ex As Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Login_Full\Login_Full.Editor\BusinessLogic.vb", "UserNameTextBox_TextChanged")
				End If
			End Try
		End If
	End Sub

	''' <summary>
	''' THIS SCREEN SHOULD ONLY ENABLE SAVE BUTTON IF DIRTY AND AFTER SAVED SUCCESSFULLY THE DATABINDER SHOULD NOT BE DIRTY
	''' Sets the control permissions for a screen.
	''' This controls what controls would be disabled, enabled, readonly or hidden 
	''' depending on what FullAccess User has access to what controls for a particular screen.
	''' From this, it will show different functionalities to different users in different security groups.
	''' </summary>
	''' <remarks></remarks>
	Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)
		Dim canContinue As Boolean = True			'<--- entry point:: if something else can prevent btnControls from being set, then use this flag.
		Dim buttonModalPermission As Security.PermissionType
		Dim textControlModalPermission As Security.PermissionType
		' Static keeps this value between calls on the same instance. It starts False, so the
		' first call with clean data takes the "already set" branch.
		Static lastDirty As Boolean

		With _cfg.Fields
			Dim dataIsDirty As Boolean = _cfg.DataBinder.IsDirty
			Dim isValid As Boolean = (canContinue And Main_IsValid())
			If dataIsDirty = lastDirty Then
				'had control permissions for all Controls already been set
			Else
				'set/reset control permissions
				lastDirty = dataIsDirty
				If dataIsDirty Then
					buttonModalPermission = Security.PermissionType.DisabledNoWhitewash
					textControlModalPermission = Security.PermissionType.ReadOnly
				Else
					buttonModalPermission = Security.PermissionType.FullAccess
					textControlModalPermission = Security.PermissionType.FullAccess
				End If
			End If

			'refresh control permissions
			If dataIsDirty AndAlso isValid Then
				.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.FullAccess
			Else
				.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
			End If

			If dataIsDirty = False Then
				.MainCancelButton.ResetCaption()
			Else
				' The ampersand makes Alt+C the mnemonic while there are changes. Clean data
				' restores the default caption.
				.MainCancelButton.Caption = "&Cancel"
			End If
			.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.FullAccess

		End With

	End Sub

	Public Function Main_IsValid() As Boolean
		With _cfg.Fields
			' Only Nothing counts as missing here, so an empty string still passes.
			If .DatabaseNameTextBox.Value Is Nothing Then Return False
			If .PasswordNameTextBox.Value Is Nothing Then Return False
			If .ServerNameTextBox.Value Is Nothing Then Return False
			If .UserNameTextBox.Value Is Nothing Then Return False
		End With
		Return True
	End Function

	Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

		Dim success As Boolean = True
		Dim canContinue As Boolean = True
		Dim canClose As Boolean = False

		With _cfg.Fields
			If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.FullAccess Then
				Exit Sub
			End If
			success = True
			canClose = True

			If success And canContinue Then

				' Setting DialogResult on the modal dialog closes it with OK.
				If _cfg.IsCloseOnSave Then
					_cfg.DialogForm.DialogResult = DialogResult.OK
				ElseIf _cfg.IsResetOnSave = False Then
					' When the dialog stays open, Refresh runs exactly once, from this branch or
					' from the reset branch below. IsInitialised is cleared first so the
					' TextChanged handlers ignore the values the refresh loads.
					_cfg.IsInitialised = False
					_cfg.Refresh()
				End If

			End If

			' If both close and reset on save are set, the screen is refreshed after DialogResult
			' has been set.
			If (success And canContinue) AndAlso _cfg.IsResetOnSave Then
				_cfg.IsInitialised = False
				_cfg.Refresh()
			End If

		End With

	End Sub

	Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
		With _cfg.Fields
			' Cancel always closes the dialog, whether or not there are unsaved changes.
			_cfg.DialogForm.DialogResult = DialogResult.Cancel
		End With
	End Sub


	''' <summary>
	''' Chance to set any special focus after the form has been displayed. 
	''' This is only important if the HasManualFocus property in your _cfg class is set to TRUE.
	''' </summary>
	''' <remarks></remarks>
	Friend Sub PostInitialise_Action()

		'If set to True, the designer will not generate a Select() on your main control when the form
		'is displayed.  This allows you to do fancy stuff like have a grid appear the first time a form
		'is shown and have all the action buttons disabled (assuming the DataBinder is refreshed AFTER
		'you've set the manual focus on).  IMPORTANT: The DataBinder must be working in FORCE mode if you
		'intend to use this technique.  DO NOT set IsDirty to TRUE (if you do the DB will strt working like 
		'mad trying to proof the ctls again.
		_cfg.HasManualFocus = True

		With _cfg.Fields
			' Focus goes to the first empty field in order: server, database, user name. If all
			' three are filled, focus goes to the password.
			If String.IsNullOrEmpty(.ServerNameTextBox.Value) Then
				CType(.ServerNameTextBox, Control).Select()
			ElseIf String.IsNullOrEmpty(.DatabaseNameTextBox.Value) Then
				CType(.DatabaseNameTextBox, Control).Select()
			ElseIf String.IsNullOrEmpty(.UserNameTextBox.Value) Then
				CType(.UserNameTextBox, Control).Select()
			Else
				CType(.PasswordNameTextBox, Control).Select()
			End If

			.VersionTextBox.Value = Common.Helpers.VersionHelper.GetVersionNumberAsString()

			' Pressing Enter in any of the four fields runs the Save path. That path exits early
			' unless the Save button has full access.
			RemoveHandler .ServerNameTextBox.EnterKeyPressed, AddressOf _cfg.BusinessLogic.MainSaveButton_Click
			RemoveHandler .DatabaseNameTextBox.EnterKeyPressed, AddressOf _cfg.BusinessLogic.MainSaveButton_Click
			RemoveHandler .UserNameTextBox.EnterKeyPressed, AddressOf _cfg.BusinessLogic.MainSaveButton_Click
			RemoveHandler .PasswordNameTextBox.EnterKeyPressed, AddressOf _cfg.BusinessLogic.MainSaveButton_Click
			AddHandler .ServerNameTextBox.EnterKeyPressed, AddressOf _cfg.BusinessLogic.MainSaveButton_Click
			AddHandler .DatabaseNameTextBox.EnterKeyPressed, AddressOf _cfg.BusinessLogic.MainSaveButton_Click
			AddHandler .UserNameTextBox.EnterKeyPressed, AddressOf _cfg.BusinessLogic.MainSaveButton_Click
			AddHandler .PasswordNameTextBox.EnterKeyPressed, AddressOf _cfg.BusinessLogic.MainSaveButton_Click

		End With

	End Sub

End Class
End Namespace
