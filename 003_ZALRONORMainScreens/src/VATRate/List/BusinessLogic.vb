' Drives the VAT rate list grid: keyboard shortcuts, combo setup for new rows, delete toggling,
' validation, permissions that follow unsaved changes, and save and cancel. Each edit path ends in
' Grid_GridChanged, which stores the row's validity in the COLUMN_ISVALID column and then
' recomputes permissions. Grid_IsValid later queries those stored flags. The _modalStateChange
' field remembers the dirty state last applied to the main form, so the form, other windows and
' menus change only when that state flips. A successful save and a cancel both end in the
' configuration's Refresh, while a failed save reloads only the grid data.
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security

Namespace VATRate.List

	Public Class BusinessLogic

#Region " Variables "

		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Starts False, and is compared with the current dirty state on each permission refresh.
		''' </summary>
		Private _modalStateChange As Boolean

#End Region

#Region " Initialise "

		Public Sub New(ByVal config As Configuration)
			Me._cfg = config
		End Sub

#End Region

#Region " Shortcut Keys "

		Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

			With _cfg

				' F12 and F11 only move focus to the save or cancel button. Alt+S and Alt+C also
				' run the click handler, but only when that button's current permission is Enabled
				' and the "Grid" tab is selected.
				If e.KeyCode = Keys.F12 Then
					' -- Save
					If .Fields.Tabs.SelectedTab = "Grid" Then _cfg.Fields.GridSaveButton.Select()
				ElseIf (e.Alt = True) And (e.KeyCode = Keys.S) Then
					' -- Save
					If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
						.Fields.GridSaveButton.Select()
						' Passing Nothing for sender and e is harmless because neither click
						' handler reads them.
						.BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
					End If
				ElseIf e.KeyCode = Keys.F11 Then
					' -- Cancel
					If .Fields.Tabs.SelectedTab = "Grid" Then _cfg.Fields.GridCancelButton.Select()
				ElseIf (e.Alt = True) And (e.KeyCode = Keys.C) Then
					' -- GridCancelButton
					If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
						.Fields.GridCancelButton.Select()
						.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
				End If

			End With

		End Sub

#End Region

#Region " Screen Navigation "

#Region " Tabs "

		''' <summary>
		''' Selected Index Changed of the tab dock
		''' </summary>
		Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)

			' -- Init the tab if is has not been done
			If Not Me._cfg.Fields.Grid.IsInitialised Then Me._cfg.Fields.Grid.Initialise()

			' -- Refresh the data if required
			If ((Not _cfg.IsInitialised) OrElse (Me._cfg.Fields.Grid.IsDirty)) OrElse (Not Grid_DATA.IsValid()) Then Me._cfg.DataBinder.Refresh_Grid()

		End Sub

#End Region

#End Region

#Region " Grid_Panel Events "

#Region " Grid_Events "

		Public Sub Grid_GridChanged(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

			' When row is Nothing, the validity flag is not written, but permissions are still
			' refreshed.
			If row IsNot Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Me.Grid_RowIsValid(row)
			Me.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Enabled, _cfg.Fields.Grid.Name)

		End Sub

		Public Sub Grid_CellEditorInitialised(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)

			With Me._cfg.Fields

				Select Case column.ColumnName
					Case Fields.Grid_Columns.VATTypeID.ColumnName
						' Only unsaved rows, which have no VATRateID, get the combo rebound to the
						' active VAT types. Saved rows keep the combo's existing list.
						If row.Value(Fields.Grid_Columns.VATRateID) Is Nothing Then
							' -- New record
							' -- Get fresh list of VAT types but only include active VAT types
							Dim getItem = RENNONOR.DataLayer.VATType.Get(True)
							' A failed data call stops the edit by throwing a ScreenDataException
							' that carries the failed result.
							If Not getItem.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(getItem, False)

							' -- Rebind
							.Grid.RebindCombo(getItem.Data)
						End If

				End Select

			End With

		End Sub

		Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

			With Me._cfg.Fields

				Select Case buttonName

					' A row that is not newly added and has no VATRateID is rejected with a
					' message, and the method returns before any flag or permission changes.
					Case "GRID_DELETEBUTTON"
						''Determine if the current row is new.
						If Not .Grid.CurrentRow(False).IsAdded AndAlso (.Grid.CurrentRow(False).Value(Fields.Grid_Columns.VATRateID) Is Nothing) Then
							' -- Show message
							MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
							Return
						End If

						''Toggle this as the delete is now handled inside the grid.
						If .Grid.CurrentRow(False).Value(Fields.Grid_Columns.VATRateID) Is Nothing OrElse .Grid.CurrentRow(False).Value(Fields.Grid_Columns.VATRateID) Is DBNull.Value Then
							.Grid.DeleteCurrentRow()
						Else
							.Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)
						End If

						' -- Repaint the grid to show the change and change to dirty
						.Grid.RepaintCurrentRow()
						' Marking the grid dirty makes the next permission refresh switch on modal
						' mode and the cancel button.
						.Grid.IsDirty = True

						' Routes the delete through the same validation and permission path as a
						' normal edit.
						Me.Grid_GridChanged(.Grid, .Grid.CurrentRow(False))

				End Select

			End With

		End Sub

		Friend Sub Grid_RowClick(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
			With Me._cfg.Fields

				' A message appears only when the error-button column is clicked on a row whose
				' error flag is set. Empty error text falls back to a generic message.
				If (CType(column, Object).Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON)) AndAlso (CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG))) Then
					If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
						MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)), False)
					Else
						MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
					End If
				End If


			End With
		End Sub

#End Region

#Region " Refresh Grid_Panel Control Permissions "

		Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

			' -- Set local defaults
			Dim defaultEnableControlDisableSave As Boolean = True

			' -- Set control
			Dim disableModalPermissionType, enableModalPermissionType As PermissionType
			With Me._cfg.Fields

				' -- Get this value because the property will clear the flag
				Dim modalStateChange As Boolean = (Me._cfg.DataBinder.IsDirty Or Me._cfg.Fields.Grid.IsDirty)

				' Save can be enabled only when the whole grid passes Grid_IsValid.
				Dim enableControlDisableSave As Boolean = (defaultEnableControlDisableSave And Me.Grid_IsValid())

				' -- Main Form
				If modalStateChange <> Me._modalStateChange Then
					Me._modalStateChange = modalStateChange
					App.MainForm.IsModal = modalStateChange

					' -- Control Permissions
					If modalStateChange Then
						' While dirty, the menus and the first SetNonActiveWindows argument become
						' ReadOnly, and the second argument becomes Disabled. When clean, all of
						' them return to Enabled.
						enableModalPermissionType = PermissionType.ReadOnly
						disableModalPermissionType = PermissionType.Disabled
					Else
						enableModalPermissionType = PermissionType.Enabled
						disableModalPermissionType = PermissionType.Enabled
					End If

					' -- Other Windows
					App.MainForm.SetNonActiveWindows(enableModalPermissionType, disableModalPermissionType)

					' -- LeftMenu
					App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = enableModalPermissionType

					' -- TopMenu
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = enableModalPermissionType

				End If

				' -- Save Button
				If modalStateChange AndAlso enableControlDisableSave Then
					' Save needs both unsaved changes and a valid grid. For example, a dirty grid
					' with one row holding a negative rate leaves save Disabled.
					.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				' -- Cancel Button
				If modalStateChange Then
					.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				' Re-applies the grid's permissions after the modal types above have been set.
				.Grid.ApplyPermissionType()

			End With


		End Sub

#End Region

#Region " Validation "

		''' <summary>
		''' A disabled grid, or one with no data, is always valid. Otherwise a row counts as errored
		''' only when its stored COLUMN_ISVALID is False, because a null flag is treated as False by
		''' the Where clause and so is not counted.
		''' </summary>
		Public Function Grid_IsValid() As Boolean

			With Me._cfg.Fields

				' -- If all is disabled then it is always valid
				If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .Grid.Data Is Nothing Then Return True

				' -- Check each row
				Dim erroredRows = From row In .Grid.Data
						Where Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)
						Select row

				' -- If we have no errors
				If Not erroredRows.Any Then

					' With no stored failures, a new current row in a dirty grid is checked
					' directly through Grid_RowIsValid, not through its stored flag.
					If .Grid.IsDirty AndAlso .Grid.IsCurrentRowNew Then
						Return Me.Grid_RowIsValid(.Grid.CurrentRow(True))
					End If

				End If

				Return Not erroredRows.Any

			End With

		End Function

		''' <summary>
		''' Deleted rows pass regardless of their content. Otherwise DateFrom, VATTypeID and VATRate
		''' must be present and the rate must not be negative, so a rate of 0 passes and -1 fails.
		''' </summary>
		Public Function Grid_RowIsValid(ByVal row As GridRow) As Boolean

			With Me._cfg.Fields

				' -- Check if deleted
				If CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then Return True

				' -- Check if empty
				If row.ValidationValue(Fields.Grid_Columns.DateFrom) Is Nothing Then Return False
				If row.ValidationValue(Fields.Grid_Columns.VATTypeID) Is Nothing Then Return False
				If row.ValidationValue(Fields.Grid_Columns.VATRate) Is Nothing Then Return False

				If row.ValidationValue(Fields.Grid_Columns.VATRate) < 0 Then Return False

				Return True
			End With
		End Function
#End Region

#End Region

#Region " Methods "

		''' <summary>
		''' saveGrid and gridSaved both start True, so the save always runs once the permission
		''' check passes.
		''' </summary>
		Public Sub GridSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

			Dim saveGrid As Boolean = True
			Dim gridSaved As Boolean = True
			Dim refreshGrid As Boolean = False

			With _cfg.Fields
				' -- Only valid with save permissions
				If Not .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then Exit Sub

				If saveGrid Then

					' -- Save Grid
					If gridSaved Then gridSaved = _cfg.DataBinder.Grid_Save()
					If .Grid.IsPartialSuccess Then refreshGrid = True

					' -- Set error message if required
					If .Grid.HasError Then
						' For example, an ErrorCount of 2 gives "2 record(s) could not be
						' saved...". The message is cleared when the grid has no error.
						.Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
					Else
						.Grid.SaveErrorMessage = Nothing
					End If
				End If

				' -- If no errors then refresh
				If saveGrid And gridSaved Then
					' After a successful save the whole configuration is refreshed. After a
					' failure only the grid data is reloaded, and the stored error message is
					' shown.
					_cfg.Refresh()
				Else
					If saveGrid Then
						' -- Refresh Combo Grid
						_cfg.DataBinder.Refresh_Grid()

						' -- Display error if required
						If .Grid.HasError Then MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
					End If
				End If
			End With

		End Sub

#End Region


		''' <summary>
		''' Cancel performs the same full configuration Refresh that follows a successful save,
		''' without saving anything.
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				_cfg.Refresh()
			End With
		End Sub

		Friend Sub Grid_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields

				' Leaving the grid on a new row drops that row when the row itself is invalid.
				If .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow(False).IsNewRow AndAlso Not Grid_RowIsValid(.Grid.CurrentRow(True)) Then
					' Only a new row that fails Grid_RowIsValid is dropped. A valid new row stays
					' in the grid when focus leaves it.
					.Grid.DeleteCurrentRow()
				End If
			End With
		End Sub

	End Class

End Namespace
