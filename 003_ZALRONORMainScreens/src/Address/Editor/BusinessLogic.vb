' Handles the address editor screen's events (field edits, keyboard shortcuts, and the save,
' cancel, delete and postcode map buttons) through one shared Configuration that holds the fields,
' the data binder and the dialog form. Each text edit marks the binder dirty and recomputes the
' buttons' modal permissions through Main_RefreshControlPermissions, which relies on Main_IsValid.
' A postcode edit also calls RefreshState, which layers state permissions built by GetState on top
' of the modal ones. Saving runs PreSave and then Save, and afterwards either closes the dialog
' with OK or reinitialises and refreshes the screen. Errors in the handlers are reported through
' SetAbortAndClose and then escalated to MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.EnterpriseObjects.Constants
Imports ZALRONOR.Common.API
Imports ZALRONOR.Common.Structures
Imports UserInterfaceType = RalnoRo.EnterpriseObjects.Constants.UserInterfaceType

Namespace Address.Editor
	Public Class BusinessLogic
		''' <summary>
		''' Every handler reads the fields, binder, dialog form and flags through this
		''' configuration, so it must be fully built before any event arrives.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		Public Sub Main_ExtPostcodeMapButton_Click(sender As Object, e As System.EventArgs) 
			With _cfg.Fields
				' Opens whatever PostcodeUrl holds using MainFormHelpers.ViewItem; RefreshState
				' hides this button while the postcode is Nothing.
				MainFormHelpers.ViewItem(.PostcodeUrl)
			End With
		End Sub

		''' <summary>
		''' Keys are tested in order and each match returns, so one key press triggers at most one
		''' action; F12 and F11 only highlight their buttons, while Alt+S and Alt+C act.
		''' </summary>
		Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
			With _cfg
				If (e.KeyCode = System.Windows.Forms.Keys.F7) Then
					' F7 passes False and F8 passes True as the second argument, moving selection
					' relative to the active control.
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
					Return
				End If
				If (e.KeyCode = System.Windows.Forms.Keys.F8) Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
					Return
				End If
				If (e.KeyCode = System.Windows.Forms.Keys.F12) Then
					_cfg.Fields.MainSaveButton.Highlight()
					Return
				End If
				' In VB "=" binds tighter than "And", so this reads as e.Alt And (KeyCode = S).
				If (e.Alt And e.KeyCode = System.Windows.Forms.Keys.S) Then
					With .Fields
						' The button is selected before the click runs; MainSaveButton_Click
						' repeats this permission check, so a direct call is also guarded.
						If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							.MainSaveButton.Select()
							_cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If
					End With
					Return
				End If
				If (e.KeyCode = System.Windows.Forms.Keys.F11) Then
					_cfg.Fields.MainCancelButton.Highlight()
					Return
				End If
				If (e.Alt And e.KeyCode = System.Windows.Forms.Keys.C) Then
					With .Fields
						If .MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							.MainCancelButton.Select()
							_cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If
					End With
					Return
				End If
			End With
		End Sub

		''' <summary>
		''' Every text box handler follows this pattern: mark dirty, then recompute permissions,
		''' with the Finally block escalating whenever IsAbortAndClose is set, even if the flag was
		''' set before this handler ran.
		''' </summary>
		Public Sub Address1TextBox_TextChanged(sender As Object, e As System.EventArgs) 
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)

				End With
			Catch ex As ScreenDataException
				' A ScreenDataException carries its own error type and user message, while any
				' other exception is reported as ScreenUnhandledError along with its stack trace.
				_cfg.SetAbortAndClose(ex.ErrorType,ex.Message,ex.ParameterText,ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError,ex.Message,ex.StackTrace)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		Public Sub Address2TextBox_TextChanged(sender As Object, e As System.EventArgs) 
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType,ex.Message,ex.ParameterText,ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError,ex.Message,ex.StackTrace)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		Public Sub Address3TextBox_TextChanged(sender As Object, e As System.EventArgs) 
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType,ex.Message,ex.ParameterText,ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError,ex.Message,ex.StackTrace)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		Public Sub CountryTextBox_TextChanged(sender As Object, e As System.EventArgs) 
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType,ex.Message,ex.ParameterText,ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError,ex.Message,ex.StackTrace)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		Public Sub CountyTextBox_TextChanged(sender As Object, e As System.EventArgs) 
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType,ex.Message,ex.ParameterText,ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError,ex.Message,ex.StackTrace)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		Public Sub PostcodeTextBox_TextChanged(sender As Object, e As System.EventArgs) 
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)
					' Only the postcode edit refreshes state, because map button visibility
					' depends on whether the postcode is Nothing.
					RefreshState()

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType,ex.Message,ex.ParameterText,ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError,ex.Message,ex.StackTrace)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		Public Sub TownTextBox_TextChanged(sender As Object, e As System.EventArgs) 
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType,ex.Message,ex.ParameterText,ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError,ex.Message,ex.StackTrace)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
			' A Static local in an instance method is kept per instance and starts False. The map
			' button's modal permission is therefore written only when the dirty state flips. For
			' example, the first edit turns IsDirty True, which differs from False, so the map
			' button becomes Invisible. Later edits leave it alone until the data is clean again.
			Static wasDataChanged As Boolean
			Dim add As Boolean = True
			With _cfg.Fields
				Dim DataChanged As Boolean = _cfg.DataBinder.IsDirty
				' Because add is always True, IsValid is just the result of Main_IsValid.
				Dim IsValid As Boolean = (add And Main_IsValid())

				If Not DataChanged = wasDataChanged Then
					Dim wasDataChanged_newEditBehaviour As PermissionType
					Dim wasDataChanged_newViewBehaviour As PermissionType

					wasDataChanged = DataChanged
					If (DataChanged) Then
						wasDataChanged_newEditBehaviour = PermissionType.Visible
						wasDataChanged_newViewBehaviour = PermissionType.Invisible
					Else
						wasDataChanged_newEditBehaviour = PermissionType.Enabled
						wasDataChanged_newViewBehaviour = PermissionType.Enabled
					End If

					.Main_ExtPostcodeMapButton.ControlPermissions.ModalPermissionType = wasDataChanged_newViewBehaviour
				End If

				'Main
				If (DataChanged) AndAlso (IsValid) Then
					' Save is offered only when there are unsaved changes that pass validation.
					' Otherwise it is hidden rather than disabled.
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
				End If

				' Cancel stays enabled in both cases. Only its caption changes, reverting to the
				' default when there is nothing to discard.
				If (Not DataChanged) Then
					.MainCancelButton.ResetCaption()
				Else
					.MainCancelButton.Caption = "&Cancel"
				End If
				.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled


				' Delete appears only when AddressID has a value, meaning the editor holds an
				' existing record.
				If (.AddressID.HasValue) Then
					.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
				End If

			End With
		End Sub

		''' <summary>
		''' The only rule checked is that Address1TextBox.Value is not Nothing. Every other field
		''' may be Nothing.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			With _cfg.Fields
				If .Address1TextBox.Value Is Nothing Then Return False
				Return True
			End With
		End Function

		Protected Function GetState() As State
			With _cfg.Fields
				' RefreshState reads only HasNoPostcode from this State.
				Dim s As New State(Not .AddressID.HasValue, .AddressID.HasValue, .PostcodeTextBox.Value Is Nothing)
				Return s
			End With
		End Function

		Public Sub RefreshState()
			Try
				With _cfg.Fields
					Dim s = GetState()


					' All three state permissions are reset first, so the map button hidden by an
					' earlier call with no postcode reappears once a postcode is entered.
					.MainSaveButton.ControlPermissions.ResetState()
					.MainDeleteButton.ControlPermissions.ResetState()
					.Main_ExtPostcodeMapButton.ControlPermissions.ResetState()

					If s.HasNoPostcode Then .Main_ExtPostcodeMapButton.ControlPermissions.StatePermissionType = PermissionType.Invisible

					' The permissions are applied only after every state change, so each button
					' shows the combined result once.
					.Main_ExtPostcodeMapButton.ControlPermissions.ApplyPermissionType()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()
					.MainDeleteButton.ControlPermissions.ApplyPermissionType()

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType,ex.Message,ex.ParameterText,ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError,ex.Message,ex.StackTrace)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs) 
			Dim saveResult As Boolean = True
			' This flag is always True, so the close and refresh branches below depend only on
			' saveResult.
			Dim _closeAfterAddingNewState As Boolean = True
			Dim _itemHasBeenAdded As Boolean = False

			With _cfg.Fields
				' This guard covers both mouse clicks and the Alt+S path.
				If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
					Exit Sub
				End If

				' If PreSave returns False, the method exits without saving and without changing
				' the dialog.
				If Not _cfg.DataBinder.Main_PreSave() Then
					Exit Sub
				End If

				saveResult = _cfg.DataBinder.Main_Save()

				If saveResult Then
					_itemHasBeenAdded = True
				End If

				If saveResult And _closeAfterAddingNewState Then
					If _cfg.IsCloseOnSave Then
						_cfg.DialogForm.DialogResult = DialogResult.OK
					Else
						' When neither close nor reset is requested, the saved AddressID is copied
						' into the spawn parameters before the refresh, so the screen reloads that
						' record.
						If Not _cfg.IsResetOnSave Then
							_cfg.IsInitialised = False
							_cfg.SpawnParameters.AddressID = .AddressID
							_cfg.Refresh()
						End If
					End If
				End If

				' Reset-on-save reinitialises without setting AddressID. If IsCloseOnSave is also
				' set, this refresh runs after DialogResult has already been set.
				If (saveResult And _closeAfterAddingNewState) AndAlso _cfg.IsResetOnSave Then
					_cfg.IsInitialised = False
					_cfg.Refresh()
				End If
			End With
		End Sub

		Public Sub CancelButton_Click(sender As Object, e As System.EventArgs) 
			With _cfg.Fields
				' Changes are not checked here; the dialog closes with Cancel even when the data
				' is dirty.
				_cfg.DialogForm.DialogResult = DialogResult.Cancel
			End With
		End Sub

		Public Sub DeleteButton_Click(sender As Object, e As System.EventArgs) 
			With _cfg.Fields
				' Because Delete_Action always returns True, this always closes the dialog with
				' OK.
				If _cfg.BusinessLogic.Delete_Action() Then _cfg.DialogForm.DialogResult = DialogResult.OK
			End With
		End Sub

		Friend Function Delete_Action() As Boolean
			With _cfg.Fields
				' Deletion here only clears AddressID in the fields. The data binder is never
				' called.
				.AddressID = Nothing
				Return True
			End With
		End Function

	End Class
End Namespace
