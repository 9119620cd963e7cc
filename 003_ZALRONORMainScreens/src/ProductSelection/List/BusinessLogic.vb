' Handles the events of the product-selection list screen: tab changes, keyboard shortcuts, grid
' buttons and row double-clicks, and the filter panel's buttons and inputs. Most handlers work
' through the shared Configuration. They clear Grid_DATA.CacheItem, set IsFilterButtonClicked and
' call Refresh. Opening a product goes through App.MainForm.OpenScreen with Details
' SpawnParameters. Editing a filter only resets the cache, sets the Filter button's permission
' from Filters_IsValid and, once the screen is initialised, hides the content panel until Filter
' is pressed again.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants.View
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Controls.Base
Imports ZALRONOR.Common

Namespace ProductSelection.List
	Public Class BusinessLogic

		Private ReadOnly _cfg As Configuration

		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub


		'Standard Screen Methods
		Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
			' Switching tabs simply re-runs the configuration's refresh.
			_cfg.Refresh()
		End Sub

		Public Sub ADDPRODUCTSELECTIONBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				' Fresh SpawnParameters are passed with no ProductID set, unlike the edit path in
				' Grid_ButtonClick, which fills it in.
				App.MainForm.OpenScreen(GetType(Screens.ProductSelection.Details.Configuration), New Screens.ProductSelection.Details.SpawnParameters, False)
			End With
		End Sub

		Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
			With _cfg

				'check for any inherited shortcut keys, like F11 and Alt-C,
				'and if found, pass control to the base MDIParent screen and ignore these keystrokes
				If (e.KeyCode = Keys.F11) Then Exit Sub
				If (e.Alt And e.KeyCode = Keys.C) Then Exit Sub

				'Look for screen specific shortcut keys F4, Alt-F and Alt-L
				If (e.KeyCode = Keys.F4) Then
					' F4 toggles the filter panel: when the expanded filter column has width 0 it
					' is collapsed, so the Expand button is highlighted, otherwise the Collapse
					' button.
					If (App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0) Then
						_cfg.Fields.FilterPanelExpandButton.Highlight()
					Else
						_cfg.Fields.FilterPanelCollapseButton.Highlight()
					End If

				ElseIf (e.Alt And e.KeyCode = Keys.F) Then

					' Alt+F runs the filter only while the Filter button's permission is Allow.
					' The filter-change handlers below switch that permission according to
					' Filters_IsValid.
					If (.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow) Then
						.Fields.FilterPanelFilterButton.Select()
						.BusinessLogic.FilterButton_Click(Nothing, Nothing)
					End If

				ElseIf (e.Alt And e.KeyCode = Keys.L) Then
					' Alt+L clears the filter without any permission check.
					.Fields.FilterPanelClearButton.Select()
					.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
				End If

			End With
		End Sub

		'Business Logic
		Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
			' The grid is initialised lazily on first use. Data is reloaded only when the screen
			' is not yet initialised, the grid is dirty or the cached grid data is not valid.
			If (Not _cfg.Fields.Grid.IsInitialised) Then _cfg.Fields.Grid.Initialise()
			If (Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid()) Then _cfg.DataBinder.Refresh_Grid()
		End Sub

		Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
			With _cfg.Fields
				Select Case buttonName
					' The button is identified by comparing its name to the edit column's Name.
					Case .Grid_Columns.EditProductSelectionButton.Name
						' Rows with no ProductID are ignored, so nothing opens.
						If (row.Value(Fields.Grid_Columns.ProductID) Is Nothing) Then Exit Sub
						' The row value is converted to Nullable(Of Integer) to fill the Details
						' screen's ProductID.
						App.MainForm.OpenScreen(GetType(Screens.ProductSelection.Details.Configuration), New Screens.ProductSelection.Details.SpawnParameters With {.ProductID = CType(row.Value(Fields.Grid_Columns.ProductID), System.Nullable(Of Integer))}, False)

				End Select
			End With
		End Sub

		Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
			With _cfg.Fields
				' The edit opens on double-click when the edit button is Allow. It also opens when
				' the button is Modal, provided it is neither a data action nor flagged modal.
				If _
				 (Fields.Grid_Columns.EditProductSelectionButton.ControlPermissions.CurrentPermissionType =
				  RalnoRo.WinForms.Security.PermissionType.Allow) OrElse
				 (Fields.Grid_Columns.EditProductSelectionButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Modal AndAlso
				  Not Fields.Grid_Columns.EditProductSelectionButton.IsDataAction AndAlso
				  Not Fields.Grid_Columns.EditProductSelectionButton.ControlPermissions.IsModal) Then
					' This literal is matched against EditProductSelectionButton.Name in
					' Grid_ButtonClick, so the two must stay identical or the double-click opens
					' nothing.
					Grid_ButtonClick(sender, "GRID_EDITPRODUCTSELECTIONBUTTON", row)
				End If
			End With
		End Sub

		Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			With _cfg.Fields
				' The cached grid data is dropped before Refresh so the stale result is not kept.
				Grid_DATA.CacheItem = Nothing

				_cfg.IsFilterButtonClicked = True

				_cfg.Refresh()

			End With
		End Sub

		Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			With _cfg.Fields
				Grid_DATA.CacheItem = Nothing

				' Resetting SpawnParameters discards any values the screen was opened with. The
				' lines below then restore the filter inputs to their defaults: empty search text
				' and the active checkbox ticked.
				_cfg.SpawnParameters = New SpawnParameters

				.DBSearchTextFilterTextBox.Value = Nothing
				.IsActiveFilterCheckBox.IsChecked = True
				.IsProductSelectionFilter = True

				' Unlike FilterButton_Click, this leaves the flag False.
				_cfg.IsFilterButtonClicked = False

				_cfg.Refresh()

			End With
		End Sub

		Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			' After collapsing, focus moves into the first child of the content panel. This needs
			' the panel to be found, to be a TableLayoutPanel and to contain at least one control.
			App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
			'update the panel previous selection of user permitted fields in the lower section
			_cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CONTENT_PANEL), _
								System.Windows.Forms.TableLayoutPanel).Controls(0), True)
		End Sub

		Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			' After expanding, focus goes back to the first filter input.
			App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
			'update the panel previous selection of user permitted fields in the upper filter
			_cfg.SelectFirstFilter()
		End Sub

		Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					'Changed filter value(s), clear any cache and switch the Filter button to "Allow"
					If (_cfg.DataBinder.Filters_IsValid) Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disallow
					End If

					Grid_DATA.CacheItem = Nothing

					'don't set dirty on init changes
					If (_cfg.IsInitialised) Then
						'filter selection changed, so filter button needs to be enabled, and content panel hidden
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

				End With
			Catch ex As ScreenDataException
				' A ScreenDataException carries its own error type and user message. Any other
				' exception is reported as ScreenUnhandledError with its stack trace.
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
			Finally
				' The Finally block raises the critical error after either catch has set the abort
				' flag.
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' The body mirrors DBSearchTextFilterTextBox_TextChanged, so any change to one should be
		''' made to both.
		''' </summary>
		Public Sub IsActiveFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					'Changed filter value(s), clear any cache and switch the Filter button to "Allow"
					If (_cfg.DataBinder.Filters_IsValid) Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disallow
					End If

					Grid_DATA.CacheItem = Nothing

					'don't set dirty on init changes
					If (_cfg.IsInitialised) Then
						'filter selection changed, so filter button needs to be enabled, and content panel hidden
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub


	End Class
End Namespace
