Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Factories

Namespace VehicleModel.List
	Partial Public Class BusinessLogic
		''' <summary>
		''' Remembers the last lock state applied, so the main form windows only change when the
		''' dirty state flips.
		''' </summary>
		Private _isModal As Boolean

		Public Sub Grid_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
			Dim isValid As Boolean = True
			Dim modalPermission, inactivePermission As PermissionType

			With _cfg.Fields
				Dim isDirty As Boolean = _cfg.DataBinder.IsDirty Or _cfg.Fields.Grid.IsDirty
				Dim canSave As Boolean = isValid And Grid_IsValid()

				If isDirty <> _isModal Then
					_isModal = isDirty
					App.MainForm.IsModal = isDirty

					If isDirty Then
						' While changes are pending, other windows are denied and the menus become
						' read-only.
						modalPermission = PermissionType.Read
						inactivePermission = PermissionType.Deny
					Else
						modalPermission = PermissionType.Write
						inactivePermission = PermissionType.Write
					End If

					App.MainForm.SetNonActiveWindows(modalPermission, inactivePermission)
					App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermission
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermission
				End If

				' Save is allowed only when there are changes and every row is valid. Cancel is
				' allowed whenever there are changes.
				If isDirty AndAlso canSave Then
					.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Write
				Else
					.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
				End If

				If isDirty Then
					.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Write
				Else
					.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
				End If

				.Grid.ApplyPermissionType()
			End With
		End Sub

		Public Function Grid_IsValid() As Boolean

			With _cfg.Fields

				' A denied grid or a grid with no data never blocks saving.
				If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Deny _
						OrElse .Grid.Data Is Nothing Then
					' ignore the grid if it doesn't have write permissions or has no data
					Return True
				End If

				' check for any invalid rows
				Dim qRows = (From row In .Grid.Data
						   Where Not row.Field(Of Boolean?)(.Grid_Columns.COLUMN_ISVALID.ColumnName)
						   Select row)

				' is the current row an invalid edited row?
				If Not qRows.Any AndAlso .Grid.IsDirty AndAlso .Grid.IsCurrentRowNew Then
					' With no stored invalid rows, an unsaved new current row is checked directly.
					Return Grid_RowIsValid(.Grid.CurrentRow(True))
				End If

				' the grid is valid if there are no invalid rows remaining
				Return Not qRows.Any

			End With
		End Function

		Public Function Grid_RowIsValid(row As GridRow) As Boolean

			' You can use this routine to check whether this row is valid
			With _cfg.Fields
				' Deleted rows pass even with missing fields, so marking a bad row deleted lets
				' the save go ahead.
				If CBool(row.ValidationValue(.Grid_Columns.COLUMN_ISDELETED)) Then
					' rows in the DELETED state are always OK when it comes to validation
					Return True

				ElseIf row.ValidationValue(.Grid_Columns.ManufacturerID) Is Nothing Then
					' If Manufacturer has not been set, then the row is invalid

					Return False
				ElseIf row.ValidationValue(.Grid_Columns.VehicleModelName) Is Nothing Then
					' If VehicleModelName has not been set, then the row is invalid

					Return False
				End If

				Return True
			End With
		End Function

		Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)
			Dim saveGrid As Boolean = True
			Dim success As Boolean = True
			Dim isPartialSuccess As Boolean = False

			With _cfg.Fields
				If Not (.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write) Then
					Exit Sub
				End If

				If saveGrid Then
					If success Then
						success = _cfg.DataBinder.Grid_Save()
					End If

					If .Grid.IsPartialSuccess Then
						isPartialSuccess = True
					End If

					If .Grid.HasError Then
						' For example, an ErrorCount of 2 gives "2 record(s) could not be
						' saved...".
						.Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
					Else
						.Grid.SaveErrorMessage = Nothing
					End If
				End If

				' A full save refreshes the whole screen. A failed save reloads only the grid,
				' keeping the error flags, and shows the message.
				If saveGrid And success Then
					_cfg.Refresh()
				ElseIf saveGrid Then
					_cfg.DataBinder.Refresh_Grid()
					If .Grid.HasError Then
						MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
					End If
				End If
			End With
		End Sub


		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				' Cancel discards pending edits by reloading the screen.
				_cfg.Refresh()
			End With
		End Sub

		Friend Sub Grid_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields
				' Leaving the grid drops a new row that is not valid yet, so it cannot
				' block the save.
				If Not .Grid.CurrentRow(False) Is Nothing _
				AndAlso .Grid.CurrentRow(False).IsNewRow _
				AndAlso Not Grid_RowIsValid(.Grid.CurrentRow(True)) Then
					.Grid.DeleteCurrentRow()
				End If
			End With
		End Sub

	End Class
End Namespace
