' Handles the user actions of the client list screen: tab changes, key shortcuts, grid button
' clicks and double clicks, and the filter panel controls. Every handler works through the shared
' Configuration held in _cfg, reaching its Fields, DataBinder and Refresh. Filter edits do not
' reload the grid directly. They clear the grid cache item, clear IsFilterButtonClicked and hide
' the content panel, and results come back only when FilterButton_Click sets the flag and calls
' Refresh. Failures in the filter handlers are recorded with SetAbortAndClose and reported through
' ScreenCriticalError.
Imports ZALRONOR.Common.Enumerations
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.DataGrids
Imports RalnoRo.WinForms.Controls.TabStrips
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Imports System.Windows.Forms

Namespace Client.List
	Public Class BusinessLogic
#Region " Private Members "
		''' <summary>
		''' Screen configuration shared by the whole screen; it holds the controls in Fields and
		''' screen state such as IsInitialised and IsFilterButtonClicked.
		''' </summary>
		Private ReadOnly _cfg As Configuration
#End Region

#Region " Constructors "
		Sub New(config As Configuration)
			_cfg = config
		End Sub
#End Region

#Region " Tabs events "
		''' <summary>
		''' A tab switch runs a full Refresh, which reloads only the newly selected tab and only
		''' when content is showing.
		''' </summary>
		Friend Sub TabChanged(sender As Object, e As EventArgs)
			_cfg.Refresh()
		End Sub
#End Region

#Region " Select events "
		Public Sub ADDCLIENTBUTTON_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				' Opens the client details screen with new spawn parameters and no ClientID,
				' unlike the grid edit button, which passes the row's ClientID.
				App.MainForm.OpenScreen(GetType(ZALRONOR.Main.Screens.Client.Details.Configuration), New ZALRONOR.Main.Screens.Client.Details.SpawnParameters, False)
			End With
		End Sub
#End Region

#Region " KeyDown events "
		Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
			With _cfg
				' F11, Alt + C are ignored here
				If e.KeyCode = System.Windows.Forms.Keys.F11 Then
					Return
				End If

				' In VB the = comparison binds tighter than And, so this reads e.Alt And (KeyCode
				' = C); returning early leaves the key unhandled here.
				If e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then
					Return
				End If

				' F4 used as FILTER PANEL expand/collapse
				If e.KeyCode = System.Windows.Forms.Keys.F4 Then
					' The width of the expanded filter panel's column shows its state. A width of
					' 0 means the panel is collapsed, so the expand button is highlighted; any
					' other width highlights the collapse button.
					If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0.0 Then
						_cfg.Fields.FilterPanelExpandButton.Highlight()
					Else
						_cfg.Fields.FilterPanelCollapseButton.Highlight()
					End If
					Return
				End If

				' Alt + F used as Filter
				If e.Alt And e.KeyCode = System.Windows.Forms.Keys.F Then
					' Alt+F runs the filter only when the Filter button currently has ReadWrite
					' permission; otherwise the key is swallowed with no action.
					If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite Then
						.Fields.FilterPanelFilterButton.Select()
						' Called with Nothing arguments because FilterButton_Click reads neither
						' sender nor e.
						.BusinessLogic.FilterButton_Click(Nothing, Nothing)
					End If
					Return
				End If

				' Alt + L used as Clear
				If e.Alt And e.KeyCode = System.Windows.Forms.Keys.L Then
					.Fields.FilterPanelClearButton.Select()
					' Unlike Alt+F, Alt+L clears without checking the Clear button's permission.
					.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
					Return
				End If
			End With
		End Sub
#End Region

#Region " Grid events "
		Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
			With _cfg.Fields
				' GRID
				If Not .Grid.IsInitialised Then
					' The grid is initialised lazily, on the first refresh of the Grid tab.
					.Grid.Initialise()
				End If

				' Reloads the grid unless the screen is initialised, the grid is not dirty and
				' Grid_DATA is valid. During the first Refresh from ShowScreen, IsInitialised is
				' still False, so the grid always reloads.
				If Not (_cfg.IsInitialised AndAlso Not .Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then
					_cfg.DataBinder.Refresh_Grid()
				End If
			End With
		End Sub

		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
			With _cfg.Fields
				' Only the edit button is handled; any other button name does nothing.
				Select Case buttonName
					Case "GRID_EDITCLIENTBUTTON"
						' A row without a ClientID value opens nothing.
						If row.Value(Fields.Grid_Columns.ClientID) Is Nothing Then Return
						App.MainForm.OpenScreen(GetType(ZALRONOR.Main.Screens.Client.Details.Configuration), New ZALRONOR.Main.Screens.Client.Details.SpawnParameters With {.ClientID = row.Value(Fields.Grid_Columns.ClientID)}, False)
				End Select
			End With
		End Sub

		Friend Sub Grid_RowDoubleClick(sender As System.Object, row As GridRow)
			With _cfg.Fields
				' OrElse binds looser than AndAlso. The edit opens on ReadWrite, or on ReadOnly
				' when the button is neither a data action nor modal; for example, ReadOnly with
				' IsDataAction True does nothing.
				If Fields.Grid_Columns.EditClientButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite OrElse Fields.Grid_Columns.EditClientButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.EditClientButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditClientButton.ControlPermissions.IsModal Then
					Grid_ButtonClick(sender, "GRID_EDITCLIENTBUTTON", row)
				End If
			End With
		End Sub
#End Region

#Region " Filter events "
		Public Sub FilterButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				Grid_DATA.CacheItem = Nothing
				' Setting the flag lets Refresh show the content panel when the filters are valid,
				' and that in turn refreshes the selected tab.
				_cfg.IsFilterButtonClicked = True
				_cfg.Refresh()
			End With
		End Sub

		Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				Grid_DATA.CacheItem = Nothing
				' Resets the spawn parameters and every filter control to its default: no client
				' type, no account manager, IsActive checked and empty search text.
				_cfg.SpawnParameters = New SpawnParameters
				.ClientTypeIDFilterComboBox.SelectedValue = Nothing
				.AccountManagerUIDFilterComboBox.SelectedValue = Nothing
				.IsActiveFilterCheckBox.IsChecked = True
				.DBSearchTextFilterTextBox.Value = Nothing
				' Cleared after the control resets, so the following Refresh keeps the content
				' panel hidden until Filter is pressed.
				_cfg.IsFilterButtonClicked = False
				_cfg.Refresh()
			End With
		End Sub

		Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
			App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
			' After collapsing, focus moves to the next tab-stop control after the content panel's
			' first child.
			_cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
		End Sub

		Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
			App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
			_cfg.SelectFirstFilter()
		End Sub


		Public Sub ClientTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					' Each filter edit re-checks the filters and enables or disables the Filter
					' button through its modal permission.
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If
					Grid_DATA.CacheItem = Nothing

					' Applies only after ShowScreen has finished. An edit then hides the shown
					' results and requires a new Filter click, while edits made during loading
					' leave the flag alone.
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
				End With
			Catch ex As ScreenDataException
				' A ScreenDataException carries its own error details; any other exception is
				' reported as ScreenUnhandledError with its stack trace.
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				' Whichever catch set the abort flag, the Finally reports the critical error once.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
			End Try
		End Sub

		Public Sub AccountManagerUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					' Same validity, cache and visibility steps as the client type handler,
					' applied here to the account manager filter.
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If
					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
			End Try
		End Sub

		Public Sub IsActiveFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
			Try
				With _cfg.Fields
					' Same steps as the other filter handlers, triggered by toggling the IsActive
					' checkbox.
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If
					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
			End Try
		End Sub

		Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As System.EventArgs)
			Try
				With _cfg.Fields
					' Runs on every text change, so the Filter button's state follows the search
					' text as it is typed.
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If
					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
			End Try
		End Sub
#End Region
	End Class
End Namespace
