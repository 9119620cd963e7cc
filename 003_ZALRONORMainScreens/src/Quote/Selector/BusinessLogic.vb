Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports ZALRONOR.Common.Structures

Namespace Quote.Selector
	Public Class BusinessLogic
		Private ReadOnly _cfg As Configuration

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

#Region " Events "

#Region " Control Events "

		''' <summary>
		''' Bound to both the Validated and EnterKeyPressed events, so pressing Enter searches the
		''' same way as leaving the box. Nothing happens unless the text or the filters changed,
		''' which keeps repeated validations without edits from querying again.
		''' </summary>
		Public Sub SearchTextBox_Validated(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .SearchTextBox.HasTextChanged Or .HasFiltersChanged Then
						' The old selected ID is cleared so the new search runs on the text alone
						' and is not narrowed to the previous quote.
						.QuoteID = Nothing
						_cfg.DataBinder.Refresh_Grid()
						' This stores the current text as the baseline, so the next validation
						' with no edits fails the change test.
						.SearchTextBox.ResetPrevText()
					End If
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				' Both catch blocks only record the error, and the critical-error screen is raised
				' here once for either kind.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg, Nothing)
				End If
			End Try
		End Sub

		''' <summary>
		''' Only "GRID_SELECTBUTTON" is handled, and any other button name is ignored. The selected
		''' row's ID and number are copied into Fields before the dialog closes with OK, so the
		''' caller reads them there.
		''' </summary>
		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
			Try
				With _cfg.Fields
					Select Case buttonName
						Case "GRID_SELECTBUTTON"
							.QuoteID = row.Value(Fields.Grid_Columns.QuoteID)
							.QuoteNoText = row.Value(Fields.Grid_Columns.QuoteNoText)
							_cfg.DialogForm.DialogResult = DialogResult.OK
					End Select
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg, Nothing)
				End If
			End Try
		End Sub

		''' <summary>
		''' The dialog closes with OK and both values are Nothing. The caller gets "no quote" as a
		''' deliberate choice, not a Cancel.
		''' </summary>
		Public Sub ClearButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				.QuoteID = Nothing
				.QuoteNoText = Nothing
				_cfg.DialogForm.DialogResult = DialogResult.OK
			End With
		End Sub

		''' <summary>
		''' The dialog closes with OK and keeps whatever selection Fields already holds.
		''' </summary>
		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
			_cfg.DialogForm.DialogResult = DialogResult.OK
		End Sub

		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			_cfg.DialogForm.DialogResult = DialogResult.Cancel
		End Sub

#End Region

#Region " Grid Events "

		Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
			With _cfg.Fields
				' A double-click acts as the select button only when that button's current
				' permission is Data, or when it is Modal and the button is neither a data action
				' nor modal itself.
				If Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Data _
					OrElse (Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Modal AndAlso Not Fields.Grid_Columns.SelectButton.IsDataAction AndAlso Not Fields.Grid_Columns.SelectButton.ControlPermissions.IsModal) Then
					Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
				End If
			End With
		End Sub


#End Region

#End Region

#Region " Public Methods "

		''' <summary>
		''' Only F4 and F11 are acted on, and each just highlights its button. Other keys pass
		''' through.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)
			With _cfg
				If e.KeyCode = Keys.F4 Then
					_cfg.Fields.MainClearButton.Highlight()
				ElseIf e.KeyCode = Keys.F11 Then
					_cfg.Fields.MainCancelButton.Highlight()
				End If
			End With
		End Sub

#End Region

	End Class
End Namespace
