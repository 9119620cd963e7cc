' Drives the stock allocation transfer editor: keyboard shortcuts, reloading the target-job list
' when the product changes, marking the screen dirty on edits, working out Save/Cancel button
' permissions, and saving or cancelling the dialog. Every member reaches shared state through the
' Configuration given at construction, including its Fields, its DataBinder and the shared
' SCREENDATA cache. Handlers share one error pattern: a ScreenDataException or any other exception
' records an abort through SetAbortAndClose, and the Finally block passes the configuration to the
' main form's critical-error routine once abort is set. After a successful save, the IsCloseOnSave
' and IsResetOnSave flags decide whether the dialog closes, reloads the same row or resets.
Namespace StockAllocation_Transfer.Editor

	Public Class BusinessLogic

#Region "Standard Members"

		''' <summary>
		''' Owning configuration; every field, binder and dialog access goes through it.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' Maps keys to navigation and button actions: F7 moves focus backward and F8 forward, F12
		''' and F11 only highlight Save and Cancel, while Alt+S and Alt+C run the click handlers. A
		''' hidden or disabled button cannot be fired from the keyboard.
		''' </summary>
		Public Sub KeyDown(
		  ByVal e As KeyEventArgs
		)

			With _cfg
				' Select Case True runs the first Case whose condition is true; comparison binds
				' tighter than And, so each Alt case reads as Alt pressed and the key matching.
				Select Case True
					Case e.KeyCode = Keys.F7
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

					Case e.KeyCode = Keys.F8
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

					Case e.KeyCode = Keys.F12
						_cfg.Fields.MainSaveButton.Highlight()

					Case e.Alt And e.KeyCode = Keys.S
						If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
							' Focus moves to the button before the save runs, so the control being
							' edited loses focus first, just as with a mouse click.
							_cfg.Fields.MainSaveButton.Select()
							_cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If

					Case e.KeyCode = Keys.F11
						_cfg.Fields.MainCancelButton.Highlight()

					Case e.Alt And e.KeyCode = Keys.C
						If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
							_cfg.Fields.MainCancelButton.Select()
							_cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If
				End Select
			End With

		End Sub


#End Region

		''' <summary>
		''' Clears the target-job selection, then, when a product is set, fetches the jobs for the
		''' product and option pair into SCREENDATA.ToJobIDComboBox_CACHEITEM and loads them into
		''' the combo; with no product the combo is disabled through its dependency permission.
		''' </summary>
		Public Sub ProductID_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					' Clearing first means a job chosen for the previous product never stays
					' selected against the new one.
					.ToJobIDComboBox.SelectedValue = CType(Nothing, Int32?)

					If .ProductID IsNot Nothing Then
						.ToJobIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
						SCREENDATA.ToJobIDComboBox_CACHEITEM = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Required.Get(.ProductID, .ProductOptionID)
						' A failed fetch aborts the screen rather than leaving the old list in
						' place.
						If SCREENDATA.ToJobIDComboBox_CACHEITEM.Success = False Then Throw New ZALRONOR.Common.Structures.ScreenDataException(SCREENDATA.ToJobIDComboBox_CACHEITEM, False)
						' Change events are suppressed while the combo is filled, so loading the
						' list is not treated as a user edit.
						RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
						.ToJobIDComboBox.Initialize(SCREENDATA.ToJobIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.JobProduct_Required.Fields.JOBID, ZALRONOR.Common.DAL.Silos.JobProduct_Required.Fields.JOBTEXT)
						RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
					Else
						.ToJobIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If

				End With
			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
			Finally
				If _cfg.IsAbortAndClose = True Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Same reload as ProductID_TextChanged, triggered by the option instead; the option is the
		''' second lookup key, and ProductID alone still decides enable versus disable.
		''' </summary>
		Public Sub ProductOptionID_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					.ToJobIDComboBox.SelectedValue = CType(Nothing, Int32?)

					If .ProductID IsNot Nothing Then
						.ToJobIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
						SCREENDATA.ToJobIDComboBox_CACHEITEM = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Required.Get(.ProductID, .ProductOptionID)
						If SCREENDATA.ToJobIDComboBox_CACHEITEM.Success = False Then Throw New ZALRONOR.Common.Structures.ScreenDataException(SCREENDATA.ToJobIDComboBox_CACHEITEM, False)
						RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
						.ToJobIDComboBox.Initialize(SCREENDATA.ToJobIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.JobProduct_Required.Fields.JOBID, ZALRONOR.Common.DAL.Silos.JobProduct_Required.Fields.JOBTEXT)
						RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
					Else
						.ToJobIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If

				End With
			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
			Finally
				If _cfg.IsAbortAndClose = True Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Set value changed to dirty control
		''' </summary>
		Public Sub ItemQtyTextBox_TextChanged(sender As Object, e As EventArgs)
			' Any quantity edit marks the binder dirty and recomputes button permissions, which
			' reveals Save and relabels Cancel.
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Data)
				End With
			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
			Finally
				If _cfg.IsAbortAndClose = True Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Set value changed to dirty control
		''' </summary>
		Public Sub ToJobIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					' Same dirty-and-refresh step as a quantity edit, so choosing a job also
					' enables Save.
					Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Data)
				End With
			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
			Finally
				If _cfg.IsAbortAndClose = True Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Works out Save and Cancel from the binder's dirty flag: Save's modal permission is
		''' Enabled only while dirty and Hidden otherwise; Cancel stays Enabled, showing
		''' "&amp;Cancel" while dirty and its reset caption when clean.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(
		  ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType,
		  Optional gridName As String = Nothing
		)
			' A Static local keeps its value between calls on this instance, so this branch runs
			' only when the dirty state flips.
			Static lastIsDirty As Boolean
			Dim primaryPermissionType As RalnoRo.WinForms.Security.PermissionType
			Dim secondaryPermissionType As RalnoRo.WinForms.Security.PermissionType

			With _cfg.Fields
				Dim isDirty = _cfg.DataBinder.IsDirty
				Dim tempClearDirtyPermissionsOnly As Boolean = True

				If isDirty <> lastIsDirty Then
					lastIsDirty = isDirty
					If isDirty = True Then
						primaryPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
						secondaryPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
					Else
						primaryPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
						secondaryPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
					End If
				End If

				' tempClearDirtyPermissionsOnly is fixed at True, so this reduces to isDirty:
				' clean after load hides Save, and typing a quantity sets IsDirty and shows it.
				If (isDirty = True AndAlso tempClearDirtyPermissionsOnly = True) Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				End If

				If isDirty = False Then
					.MainCancelButton.ResetCaption()
				Else
					' The ampersand makes C the access key, matching the Alt+C shortcut in
					' KeyDown.
					.MainCancelButton.Caption = "&Cancel"
				End If
				.MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
			End With
		End Sub

		''' <summary>
		''' A screen with no RowID counts as add and one with a RowID as edit, so the two flags are
		''' always opposite.
		''' </summary>
		Protected Function GetState() As State
			With _cfg.Fields
				Dim _SpawnedFromNew As Boolean = (.RowID Is Nothing)
				Dim _SpawnedFromEdit As Boolean = (.RowID IsNot Nothing)
				Return New State(_SpawnedFromNew, _SpawnedFromEdit)
			End With
		End Function

		''' <summary>
		''' Resets the Save button's permission state and then applies it to the control;
		''' Configuration.Refresh calls this after recomputing permissions.
		''' </summary>
		Public Sub RefreshState()
			Try
				With _cfg.Fields
					Dim screenState = GetState()
					.MainSaveButton.ControlPermissions.ResetState()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()
				End With
			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
			Finally
				If _cfg.IsAbortAndClose = True Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Does nothing unless Save is currently Enabled, which also covers Enter through the
		''' dialog's AcceptButton and Alt+S, and stops if Main_PreSave returns False. The Main_Save
		''' result then decides what follows; doClose is never changed from True.
		''' </summary>
		Public Sub MainSaveButton_Click(
		  ByVal sender As Object,
		  ByVal e As EventArgs
		)

			Dim [continue] As Boolean = True
			Dim doClose As Boolean = True
			Dim saveOK As Boolean = False

			With _cfg.Fields
				If .MainSaveButton.ControlPermissions.CurrentPermissionType <> RalnoRo.WinForms.Security.PermissionType.Enabled Then Exit Sub
				If _cfg.DataBinder.Main_PreSave = False Then Exit Sub

				[continue] = _cfg.DataBinder.Main_Save()
				If [continue] = True Then saveOK = True

				' On success with IsCloseOnSave (default True), setting DialogResult OK closes the
				' modal dialog. Otherwise, unless resetting, IsInitialised is cleared and RowID is
				' copied into the spawn parameters so Refresh rebinds the saved row.
				If [continue] = True And doClose = True Then
					If _cfg.IsCloseOnSave = True Then
						_cfg.DialogForm.DialogResult = DialogResult.OK
					Else
						If _cfg.IsResetOnSave = False Then
							_cfg.IsInitialised = False
							_cfg.SpawnParameters.RowID = .RowID
							_cfg.Refresh()
						End If
					End If
				End If
			End With

			' Reset path: clearing IsInitialised forces Refresh to rebind every control, with the
			' spawn parameters left unchanged.
			If [continue] = True And doClose = True AndAlso _cfg.IsResetOnSave = True Then
				_cfg.IsInitialised = False
				_cfg.Refresh()
			End If
		End Sub

		''' <summary>
		''' Setting DialogResult Cancel closes the dialog at once without saving, whether or not the
		''' screen is dirty.
		''' </summary>
		Public Sub CancelButton_Click(
		ByVal sender As Object,
		ByVal e As EventArgs
		)
			With _cfg.Fields
				_cfg.DialogForm.DialogResult = DialogResult.Cancel
			End With
		End Sub

	End Class


End Namespace
