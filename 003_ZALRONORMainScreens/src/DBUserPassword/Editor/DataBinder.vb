Option Strict On
Option Explicit On
Option Infer On

Namespace DBUserPassword.Editor
	''' <summary>
	''' Binds the DBUser record for the screen's DBUserID to the controls in _cfg.Fields and saves
	''' the new password. The loaded row is kept in the SCREENDATA module.
	''' </summary>
	Public Class DataBinder
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Cleared after each full RefreshControls and after a successful save, so filling the
		''' controls from code does not count as an unsaved edit.
		''' </summary>
		Public Property IsDirty As Boolean = False

		Public Sub New(configuration As Configuration)
			Me._cfg = configuration
			IsDirty = False
		End Sub

		''' <summary>
		''' Loads the row for DBUserID into SCREENDATA.CacheItem. It throws ScreenDataException
		''' (flag False) when the fetch fails, or (flag True) when the result is not a single row.
		''' With no ID it clears the cache so that a row loaded earlier is not reused.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .DBUserID IsNot Nothing Then
					Dim result As ZALRONOR.Common.DAL.Framework.CacheItem = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser.Get(.DBUserID)
					If result.Success = False Then Throw New ZALRONOR.Common.Structures.ScreenDataException(result, False)
					If result.IsSingleRow = False Then Throw New ZALRONOR.Common.Structures.ScreenDataException(result, True)
					SCREENDATA.CacheItem = result
				Else
					SCREENDATA.CacheItem = Nothing
				End If
			End With
		End Sub

		Public Sub RefreshControls()
			With _cfg.Fields

				'stop the controls being set dirty when we set the values.
				RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
				' The catch sets IsSuppressEvents back to False before rethrowing, so a failed
				' load does not leave control events switched off.
				Try

				' On the first load every control is blanked, and then DBUserID is taken from the
				' spawn parameters. If the screen was not spawned with an ID, DBUserID stays
				' Nothing.
				If _cfg.IsInitialised = False Then
					.DBUserID = Nothing
					.UserNameTextBox.Value = Nothing
					.Confirm_New_PasswordTextBox.Value = Nothing
					.Enter_Current_PasswordTextBox.Value = Nothing
					.UserPasswordTextBox.Value = Nothing

					'Set the Selection parameters if we have been spawned
					.DBUserID = _cfg.SpawnParameters.DBUserID

				End If

				' This must come after DBUserID is set, because LoadScreenData reads it to pick
				' the row.
				LoadScreenData()

				' When aborting, only the suppression flag is reset, and IsDirty is left as it
				' was.
				If _cfg.IsAbortAndClose Then
					'if we are closing then don't bother loading a heap of stuff

					RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

				Else
					If .DBUserID IsNot Nothing Then
						.UserNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.DBUser.Fields.USERNAME, True)
					End If

					' With no ID, the username defaults to the logged-in user only on the first
					' load. Later refreshes keep whatever the box already holds.
					If .DBUserID Is Nothing Then
						If _cfg.IsInitialised = False Then
							.UserNameTextBox.Value = RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserName
						End If
					End If


					RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
					IsDirty = False
				End If
				Catch
				RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
				Throw
				End Try

			End With

		End Sub

		Public Sub SetControlInitialValues()
			'Do nothing at this stage.
		End Sub

		''' <summary>
		''' Shows any collected messages joined by CRLF. It returns True, so the save goes ahead,
		''' only when the list is empty.
		''' </summary>
		Public Function Main_PreSave() As Boolean
			With _cfg.Fields

				Dim messages As New List(Of String)

				'add your pre-save messages here

				If messages.Count > 0 Then
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, messages), False)
				End If

				'return true to save or false to halt the save.
				Return messages.Count = 0
			End With
		End Function

		''' <summary>
		''' Sends DBUserID and the new password text to DBUserPassword.Save. On success it keeps the
		''' returned ID. On failure it logs only non-validation errors, but always shows the user
		''' error message.
		''' </summary>
		Public Function Main_Save() As Boolean
			With _cfg.Fields

				Dim ProcResult As ZALRONOR.Common.DAL.Framework.ProcResult = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserPassword.Save(.DBUserID, .UserPasswordTextBox.Value, Nothing)
				If ProcResult.Success Then
					.DBUserID = ProcResult.ReturnValue
					IsDirty = False
				Else
					If ProcResult.IsNotValidation = True Then MainForm.LogScreenProcResultError(ProcResult, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\DBUserPassword\DBUserPassword.Editor\DataBinder.vb", "Main_Save")
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage, False)
				End If

				' Copied whether the save succeeded or not, so the configuration reflects the
				' latest attempt.
				_cfg.HasRowVersionValidation = ProcResult.HasRowVersionValidation

				Return ProcResult.Success

			End With
		End Function

	End Class
End Namespace
