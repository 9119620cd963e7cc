' Handles user actions on the job cost list screen: key shortcuts, tab switches, filter panel
' buttons and changes to the three filter combo boxes. Every handler works through the
' Configuration passed in at construction. Filter and clear clicks drop Grid_DATA.CacheItem and
' set IsFilterButtonClicked, then call Configuration.Refresh, which decides whether the content
' panel shows. Each combo box change rechecks whether the filter button is enabled, drops the grid
' cache and, once the screen is initialised, hides the content until filtering runs again. A
' client change also reloads the job list for that client, and failures mark the screen to abort
' and report a critical error.
Imports System.ComponentModel
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Settings

Namespace Job_Cost.List

	Public Class BusinessLogic
		Private ReadOnly _cfg As Configuration

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		Friend Sub TabChanged(sender As Object, e As EventArgs)
			' Refresh chooses its tab-specific work from Fields.Tabs.SelectedTab, so a tab switch
			' only needs to rerun it.
			_cfg.Refresh()
		End Sub

		Public Sub KeyDown(ByVal e As KeyEventArgs)
			With _cfg

				' F11 is consumed here with no action, before any other key check runs.
				Select Case e.KeyCode
					Case Keys.F11
						Exit Sub

				End Select
				Select Case True
					' Alt+C likewise ends handling without doing anything.
					Case e.Alt And e.KeyCode = Keys.C

						Exit Sub

				End Select

				' F4 highlights the button that would toggle the filter panel. A zero-width
				' expanded filter column means the panel is collapsed, so Expand is highlighted;
				' otherwise Collapse is.
				If e.KeyCode = Keys.F4 Then
					If RalnoRo.WinForms.Base.App.MainForm.ScreenDock. _
						GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
						.Fields.FilterPanelExpandButton.Highlight()
					Else
						.Fields.FilterPanelCollapseButton.Highlight()
					End If
				ElseIf e.Alt And e.KeyCode = Keys.F Then
					' Alt+F runs the filter only when the filter button's current permission is
					' Enabled, so the shortcut does nothing while the button is disabled for
					' invalid filters.
					If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
						.Fields.FilterPanelFilterButton.Select()
						.BusinessLogic.FilterButton_Click(Nothing, Nothing)
					End If
				ElseIf e.Alt And e.KeyCode = Keys.L Then
					' Alt+L clears the filters with no permission check.
					.Fields.FilterPanelClearButton.Select()
					.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
				End If
			End With
		End Sub

		Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
			' The grid is initialised lazily, before the reload decision is made.
			If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
			' The reload is skipped only when the screen is initialised, the grid is not dirty and
			' Grid_DATA is still valid. Clearing Grid_DATA.CacheItem elsewhere is what forces a
			' reload after a filter change.
			If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso
			   Grid_DATA.IsValid() Then Exit Sub
			_cfg.DataBinder.Refresh_Grid()
		End Sub

		Public Sub FilterButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				' Dropping the cache makes the next grid refresh load data for the current
				' filters.
				Grid_DATA.CacheItem = Nothing

				' The flag is set before Refresh so that Refresh shows the content panel when the
				' filters are valid.
				_cfg.IsFilterButtonClicked = True
				_cfg.Refresh()
			End With
		End Sub

		Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				Grid_DATA.CacheItem = Nothing

				' A fresh SpawnParameters discards any filter values the screen was opened with.
				_cfg.SpawnParameters = New SpawnParameters()
				.ClientIDFilterComboBox.SelectedValue = Nothing
				.JobIDFilterComboBox.SelectedValue = Nothing
				.CostTypeIDFilterComboBox.SelectedValue = Nothing

				' With the flag false, Refresh keeps the content hidden until the filter is
				' applied again.
				_cfg.IsFilterButtonClicked = False
				_cfg.Refresh()
			End With
		End Sub

		Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
			' After collapsing, focus moves forward from the content panel's first child to the
			' next tab-stop control, wrapping if needed.
			RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
			_cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
		End Sub

		Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
			RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
			' After expanding, focus goes to the first filter control that follows the collapse
			' button.
			_cfg.SelectFirstFilter()
		End Sub

		Public Sub ClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try

				With _cfg.Fields
					' The filter button is enabled only while DataBinder reports the whole filter
					' set as valid.
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If

					' The job choice depends on the client, so it is cleared on every client
					' change before the job list is rebuilt.
					.JobIDFilterComboBox.SelectedValue = Nothing

					If .ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
						' Loads the jobs for the chosen client. An unsuccessful result is turned
						' into a ScreenDataException, which is handled below.
						FILTER_PANEL_DATA.JobID_CACHEITEM = RENNONOR.DataLayer.Job_SimpleList.Get(.ClientIDFilterComboBox.SelectedValue, True)
						If Not FILTER_PANEL_DATA.JobID_CACHEITEM.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.JobID_CACHEITEM, False)
						' The suppression flag is switched on only for the duration of filling the
						' job list.
						WFSV.IsSuppressEvents = True
						.JobIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.Job_SimpleList.Fields.JOBID, ZALRONOR.Common.DAL.Silos.Job_SimpleList.Fields.JOBFULLNAME)
						WFSV.IsSuppressEvents = False
						' The job combo box is editable only while a client is chosen; with no
						' client it is emptied and made read-only.
						.JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
					Else
						.JobIDFilterComboBox.Clear()
						.JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
					End If

					' Every filter change invalidates the grid cache. Before the screen is
					' initialised, the flag and the content panel are left for ShowScreen and
					' Refresh to set.
					Grid_DATA.CacheItem = Nothing
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
				End With
			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				' Both catch blocks set the abort-and-close state. The Finally block then reports
				' a critical error that names this handler.
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , , "ClientIDFilterComboBox_SelectedValueChanged")
			End Try
		End Sub

		Public Sub JobIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try

				With _cfg.Fields
					' This follows the same validation, cache drop and content hiding as the
					' client handler, but has no dependent list to reload.
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If

					Grid_DATA.CacheItem = Nothing
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
				End With
			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , , "JobIDFilterComboBox_SelectedValueChanged")
			End Try
		End Sub

		Public Sub CostTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try

				With _cfg.Fields
					' This follows the same steps as the job handler, with the same error
					' reporting.
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If

					Grid_DATA.CacheItem = Nothing
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
				End With
			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , , "CostTypeIDFilterComboBox_SelectedValueChanged")
			End Try
		End Sub


	End Class
End Namespace
