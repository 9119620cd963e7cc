' Holds the editor's behaviour: key shortcuts, field-change handlers, save and cancel, and the
' rules that decide when save is enabled. Field edits set the DataBinder's IsDirty flag and then
' call Main_RefreshControlPermissions, which enables save only when the data is dirty and
' Main_IsValid passes. Saving runs DataBinder.Main_PreSave and then Main_Save. On success it
' either closes the dialog with OK or forces a full reload through Configuration.Refresh. Handlers
' that can throw route errors to SetAbortAndClose and report a critical error from their Finally
' block, so a failure ends the screen instead of propagating.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Enums
Imports RalnoRo.WinForms.Interfaces

Namespace ProductSelection_CreateFromJob.Editor
	''' <summary>
	''' This contains the majority of the logic for a screen
	''' </summary>
	Public Class BusinessLogic
		''' <summary>
		''' Shared screen configuration, through which this class reaches the fields, the DataBinder
		''' and the dialog form.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

#Region "                  ------------------  KEY EVENT HANDLER ----------------                  "

		''' <summary>
		''' Called from Configuration.KeyDown for every key the screen receives, and only F7, F8,
		''' F11, F12, Alt+S and Alt+C do anything. F11 and F12 only highlight the buttons. The Alt
		''' shortcuts run the click handlers directly, so they first check the button's current
		''' permission and do nothing unless it is Enabled.
		''' </summary>
		Public Sub KeyDown(ByVal e As KeyEventArgs)
			With _cfg
				' Move Backwards/Forwards thru controls
				If e.KeyCode = Keys.F7 Then
					' F7 and F8 cycle through tab-stop controls with wrapping, so F8 on the last
					' control returns to the first.
					_cfg.SelectNextControl(DirectCast(_cfg.Screen.ActiveControl, Windows.Forms.Control), False) ' Shift Focus Backwards
				ElseIf e.KeyCode = Keys.F8 Then
					_cfg.SelectNextControl(DirectCast(_cfg.Screen.ActiveControl, Windows.Forms.Control), True) ' Shift Focus Forwards
					' Main Save
				ElseIf e.KeyCode = Keys.F12 Then
					_cfg.Fields.MainSaveButton.Highlight() ' Allows You to Notice that you clicked it
				ElseIf e.Alt And e.KeyCode = Keys.S Then
					If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
						_cfg.Fields.MainSaveButton.Select() ' Have to force the focus on the button so the data gets validated.
						' _cfg.BusinessLogic is this same instance, created by
						' Configuration.Initialise; the handler reads neither sender nor e, so
						' passing Nothing for both is fine.
						_cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					End If
					' Main Cancel
				ElseIf e.KeyCode = Keys.F11 Then
					_cfg.Fields.MainCancelButton.Highlight() ' Allows You to Notice that you clicked it
				ElseIf e.Alt And e.KeyCode = Keys.C Then
					If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
						_cfg.Fields.MainCancelButton.Select()
						_cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
				End If
			End With
		End Sub

#End Region

#Region "                  ------------------  CONTROL SPECIFIC EVENT HANDLERS  ----------------                  "

		''' <summary>
		''' Any change of client marks the screen dirty and re-evaluates the save and cancel
		''' buttons; the end client and product name handlers below follow the same pattern.
		''' </summary>
		Public Sub ClientIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.FieldUpdate)
				End With
			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
			Finally
				If (_cfg.IsAbortAndClose) Then Main.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub EndClientIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.FieldUpdate)
				End With
			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
			Finally
				If (_cfg.IsAbortAndClose) Then Main.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub NewProductNameTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.FieldUpdate)
				End With
			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
			Finally
				If (_cfg.IsAbortAndClose) Then Main.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

#End Region

#Region "                  ------------------  PERMISSIONS AND VALIDITY CHECKING  ----------------                  "

		''' <summary>
		''' Recomputes button permissions from the DataBinder's dirty flag and Main_IsValid. For
		''' example, typing a product name makes IsDirty True and gives a non-null value, so save
		''' becomes Enabled; after RefreshControls clears IsDirty, save returns to Disabled.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
			Dim mainPermissionsEnabled As Boolean = True
			Dim newSaveButtonModalState As PermissionType
			Dim newCancelButtonModalState As PermissionType

			' Static local: it keeps the last seen dirty value between calls on this instance, so
			' the block below runs only when the dirty flag flips.
			Static isDirty As Boolean

			With _cfg.Fields
				Dim isCurrentDirty As Boolean = _cfg.DataBinder.IsDirty
				' mainPermissionsEnabled is True at this point, so isValid comes down to
				' Main_IsValid.
				Dim isValid As Boolean = mainPermissionsEnabled And Main_IsValid()

				' ****************************************************************************
				' Determine the dirty state.

				'Determine if the dirty state has changed.
				If isCurrentDirty <> isDirty Then
					isDirty = isCurrentDirty
					If isCurrentDirty Then
						'We have changed from a not dirty to dirty state
						newSaveButtonModalState = PermissionType.[ReadOnly]
						newCancelButtonModalState = PermissionType.Disabled
					Else
						'We have changed from a dirty to not dirty state
						newSaveButtonModalState = PermissionType.Enabled
						newCancelButtonModalState = PermissionType.Enabled
					End If
				End If

				' ****************************************************************************
				' Update Save Button

				'Update the Save Index state
				If isCurrentDirty AndAlso isValid Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				' ****************************************************************************
				' Update Cancel Button

				If Not isCurrentDirty Then
					' When clean, the cancel button shows its default caption; once dirty it reads
					' Cancel, with C as its Alt mnemonic, matching the KeyDown shortcut.
					.MainCancelButton.ResetCaption()
				Else
					.MainCancelButton.Caption = "&Cancel"
				End If
				' Cancel stays enabled whether or not there are unsaved changes.
				.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			End With
		End Sub

		''' <summary>
		''' Only the product name is checked: a Nothing value fails, and the client combos do not
		''' affect validity.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			With _cfg.Fields
				If .NewProductNameTextBox.Value Is Nothing Then Return False
				Return True
			End With
		End Function

		''' <summary>
		''' Add and Edit are always opposite: Add while no ProductID has been assigned, Edit once
		''' Main_Save has stored one.
		''' </summary>
		Protected Function GetState() As State

			With _cfg.Fields
				Return New State(Not .ProductID.HasValue, .ProductID.HasValue)
			End With
		End Function

		''' <summary>
		''' Refresh calls this after Main_RefreshControlPermissions, so the save button's permission
		''' is reset and reapplied once its modal type has been set.
		''' </summary>
		Public Sub RefreshState()
			Try
				With _cfg.Fields
					Dim currentState As State = GetState()

					.MainSaveButton.ControlPermissions.ResetState()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()
				End With
			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
			Finally
				If (_cfg.IsAbortAndClose) Then Main.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

#End Region

#Region "                  ------------------  BUTTON PRESSES  ----------------                  "

		''' <summary>
		''' Checks that save is Enabled because both the Alt+S path and the Click event reach this
		''' method. Main_PreSave must pass before Main_Save runs. A failed save leaves the screen
		''' open with the user's edits.
		''' </summary>
		Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			Dim isSaved As Boolean = True
			Dim closeScreen As Boolean = True
			Dim okToSpawn As Boolean = False
			With _cfg.Fields
				If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Return

				' Pre Validate
				If Not _cfg.DataBinder.[Main_PreSave]() Then Return

				' If we are not closing screen we will show our own messages so stop base method showing message
				isSaved = _cfg.DataBinder.Main_Save()
				If isSaved Then okToSpawn = True
				' Close the screen if only sucsessful
				If (isSaved And closeScreen) Then
					' IsCloseOnSave defaults to True, so by default a successful save just sets
					' DialogResult OK. Otherwise IsInitialised is cleared and Refresh reloads the
					' screen, which makes RefreshControls blank the fields and clear ProductID
					' again.
					If _cfg.IsCloseOnSave Then
						_cfg.DialogForm.DialogResult = DialogResult.OK
					Else
						If Not _cfg.IsResetOnSave Then
							_cfg.IsInitialised = False
							_cfg.Refresh()
						End If
					End If
				End If
				If isSaved And closeScreen Then
					' This block is separate from the one above, so when IsCloseOnSave and
					' IsResetOnSave are both True, the dialog result is set to OK and the screen
					' is also reloaded.
					If _cfg.IsResetOnSave Then
						_cfg.IsInitialised = False
						_cfg.Refresh()
					End If
				End If
			End With
		End Sub

		Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			With _cfg.Fields
				' Closes the dialog with Cancel without checking IsDirty or asking the user first.
				_cfg.DialogForm.DialogResult = DialogResult.Cancel
			End With
		End Sub
#End Region

	End Class
End Namespace
