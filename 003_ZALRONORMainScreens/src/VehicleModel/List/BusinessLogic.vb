Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace VehicleModel.List
	''' <summary>
	''' Handles keys, grid events and button actions for the vehicle model list screen.
	''' </summary>
	Public Class BusinessLogic

		Private ReadOnly _cfg As Configuration

		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

		Public Sub KeyDown(ByVal e As KeyEventArgs)
			With _cfg
				' Only the first matching case runs. F12 and F11 only move focus, while Alt+S and
				' Alt+C also run the action.
				Select Case True
					Case e.KeyCode = Keys.F12
						Select Case .Fields.Tabs.SelectedTab
							Case "Grid"
								' Focus on save button instead
								_cfg.Fields.GridSaveButton.Select()
						End Select

					Case e.Alt And e.KeyCode = Keys.S
						' Save shortcut key
						If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write _
								AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
							' Selecting the button first moves focus off the grid, as a mouse
							' click would.
							.Fields.GridSaveButton.Select()
							.BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
						End If

					Case e.KeyCode = Keys.F11
						Select Case .Fields.Tabs.SelectedTab
							Case "Grid"
								' Focus on cancel button instead
								_cfg.Fields.GridCancelButton.Select()
						End Select

					Case e.Alt And e.KeyCode = Keys.C
						' Cancel shortcut key
						If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Write _
								AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
							.Fields.GridCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If
				End Select
			End With

		End Sub

		Public Sub RefreshGrids_GridTab(ByVal sender As System.Object, ByVal e As System.EventArgs)

			' The grid is initialised the first time this tab is shown.
			If Not _cfg.Fields.Grid.IsInitialised Then
				_cfg.Fields.Grid.Initialise()
			End If

			' Reloads unless the screen is already initialised, the grid is clean and Grid_DATA is
			' valid.
			If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) _
					OrElse Not Grid_DATA.IsValid() Then
				_cfg.DataBinder.Refresh_Grid()
			End If
		End Sub

		Public Sub Grid_GridChanged(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
			' Refresh valid state
			If Not row Is Nothing Then
				' Grid_IsValid reads COLUMN_ISVALID, so it must be updated before the permissions
				' are refreshed below.
				row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
			End If

			Grid_RefreshControlPermissions(UserInteractionType.Edit, _cfg.Fields.Grid.Name) ' set the enabled/disabled status of controls related to this
		End Sub

		Public Sub Grid_CellEditorInitialised(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)
			' Grid_CellEditorInitialised gets fired when a grid is being edited.
			With _cfg.Fields
				Select Case column.ColumnName
					Case .Grid_Columns.ManufacturerID.ColumnName
						' Only new rows, which have no VehicleModelID, get the manufacturer combo
						' rebound. A failed lookup throws a ScreenDataException.
						If row.Value(.Grid_Columns.VehicleModelID) Is Nothing Then	' new row
							Dim cc As Common.DAL.Framework.CacheItem = Common.Helpers.RENNONOR.DataLayer.Manufacturer.Get(True)
							If Not cc.Success Then
								Throw New Common.Structures.ScreenDataException(cc, False)
							End If
							.Grid.RebindCombo(cc.Data)
						End If
				End Select
			End With
		End Sub

		Public Sub Grid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
			' Grid_ButtonClick gets fired when the grid cell button is being clicked.
			With _cfg.Fields
				Select Case buttonName
					Case "GRID_DELETEBUTTON"
						If Not .Grid.CurrentRow(False).IsAdded AndAlso .Grid.CurrentRow(False).Value(.Grid_Columns.VehicleModelID) Is Nothing Then
							' this row cannot be deleted as it does not exist in the database
							MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
							Exit Sub
						End If

						' Rows without an ID are removed outright. For saved rows COLUMN_ISDELETED
						' is toggled, so a second click undeletes the row.
						If .Grid.CurrentRow(False).Value(.Grid_Columns.VehicleModelID) Is Nothing _
								OrElse .Grid.CurrentRow(False).Value(.Grid_Columns.VehicleModelID) Is DBNull.Value Then
							' mark the row as deleted
							.Grid.DeleteCurrentRow()
						Else
							' mark the row as deleted, but keep it in the data so we can refer to the BLID
							.Grid.CurrentRow(False).Value(.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False).Value(.Grid_Columns.COLUMN_ISDELETED)
						End If

						.Grid.RepaintCurrentRow()
						' IsDirty is set before Grid_GridChanged so the permission refresh sees
						' the pending change and locks other windows.
						.Grid.IsDirty = True
						Grid_GridChanged(.Grid, .Grid.CurrentRow(False))

				End Select
			End With
		End Sub

		Friend Sub Grid_RowClick(ByVal sender As System.Object, ByVal column As RalnoRo.WinForms.Controls.Grids.GridColumn, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

			' Grid_RowClick gets fired when a cell inside the grid is being clicked.

			With _cfg.Fields
				If column.Equals(.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(.Grid_Columns.COLUMN_ERRORFLAG)) Then
					' The column has an error icon, so show the error message (if there is any)
					If row.Value(.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
						MessageBoxHelper.ShowOK(CStr(row.Value(.Grid_Columns.COLUMN_ERRORTEXT)), False)
					Else
						' this is just in-case we cannot find the error message
						MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
					End If
				End If

			End With
		End Sub

	End Class
End Namespace
