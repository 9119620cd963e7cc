' Handles the location list screen's grid events and decides when the grid must be reloaded.
' RefreshGrids_GridTab initialises the grid if needed and skips reloading only when the screen is
' initialised, the grid is not dirty and Grid_DATA reports valid; otherwise it calls the
' DataBinder. The edit button opens the location editor for the clicked row, and a row
' double-click goes down the same path when the button's permissions allow it.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security

Namespace Location.List

	Public Class BusinessLogic

		Private ReadOnly _cfg As Configuration

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		Public Sub KeyDown(e As KeyEventArgs)
			With _cfg
				Select Case True
					Case e.KeyCode = Keys.F11
					Case e.Alt And e.KeyCode = Keys.C
					Case Else
						Return
				End Select
			End With
		End Sub

		Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
			If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
			' IsInitialised is set only after ShowScreen's first Refresh, so the first call always
			' reaches the DataBinder reload.
			If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid() Then Return
			_cfg.DataBinder.Refresh_Grid()
		End Sub

		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
			With _cfg.Fields
				Select Case True
					Case buttonName = "GRID_EDITLOCATIONBUTTON"
						' A row without a LocationID has no location to open, so the click is
						' ignored.
						If row.Value(Fields.Grid_Columns.LocationID) Is Nothing Then Return
						Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(ZALRONOR.Main.Screens.Location.Editor.Configuration), New ZALRONOR.Main.Screens.Location.Editor.SpawnParameters With {.LocationID = row.Value(Fields.Grid_Columns.LocationID)})
						' The screen is refreshed unless the dialog was cancelled, and even after
						' a cancel if the result reports row-version validation.
						If Not result.Result = DialogResult.Cancel OrElse result.HasRowVersionValidation Then
							_cfg.Refresh()
						End If
				End Select
			End With
		End Sub

		Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
			With _cfg.Fields
				Select Case True
					' A double-click counts as an edit click when the button is Enabled, or when
					' it is NotEnabled but is neither a data action nor modal.
					Case Fields.Grid_Columns.EditLocationButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled, Fields.Grid_Columns.EditLocationButton.ControlPermissions.CurrentPermissionType = PermissionType.NotEnabled AndAlso Not Fields.Grid_Columns.EditLocationButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditLocationButton.ControlPermissions.IsModal
						Call Grid_ButtonClick(sender, "GRID_EDITLOCATIONBUTTON", row)
				End Select
			End With
		End Sub

	End Class

End Namespace
