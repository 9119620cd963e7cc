' Handles user actions on an event log list screen: keyboard shortcuts, the grid's edit button and
' row double-click, the filter panel buttons, and changes to each filter control. All screen state
' lives on the Configuration passed to the constructor. Every handler reads and sets its Fields,
' DataBinder and flags such as IsFilterButtonClicked and IsInitialised. Each filter change
' re-checks filter validity to enable or disable the Filter button and drops the cached grid data.
' Once the screen is initialised, it also hides the content panel until the list is refreshed. The
' Filter and Clear actions end by calling Refresh on the configuration, and the same reload
' follows a completed edit.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Main.Screens.EventLog.Editor
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons.TextButtons
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Selectors
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

#Region " EventLog.List "

#Region " EventLog.List - CLASS DEFINITION "

Namespace EventLog.List
Public Class BusinessLogic

#End Region

#Region " EventLog.List - Class New "

	''' <summary>
	''' Set once in the constructor, and every handler works only through it, so one instance serves
	''' exactly one screen.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	Public Sub New(ByVal config As Configuration)

		_cfg = config

	End Sub

#End Region

#Region " EventLog.List - KeyDown - for each control on the screen "

	''' <summary>
	''' Uses an If/ElseIf chain, so only the first matching shortcut acts. F11 and Alt+C return at
	''' once and are left to other handling.
	''' </summary>
	Public Sub KeyDown(ByVal e As KeyEventArgs)
		With _cfg
			If e.KeyCode = Keys.F11 Then Exit Sub
			If e.Alt And e.KeyCode = Keys.C Then Exit Sub ' Close Button

			' F4: Expand or Collapse Filter Panel.
			If e.KeyCode = Keys.F4 Then
				' A filter panel column width of zero means the panel is collapsed, so F4
				' highlights Expand; any other width highlights Collapse.
				If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
					.Fields.FilterPanelExpandButton.Highlight()
				Else
					.Fields.FilterPanelCollapseButton.Highlight()
				End If

				'Alt + F: Filter
			ElseIf e.Alt And e.KeyCode = Keys.F Then
				' The shortcut filters only while the Filter button is enabled, so Alt+F cannot
				' run a filter the button itself would refuse. Focus moves to the button first,
				' then the click handler is called directly; it ignores its Nothing arguments.
				If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
					.Fields.FilterPanelFilterButton.Select()
					.BusinessLogic.FilterButton_Click(Nothing, Nothing)
				End If

				'Alt + L: Clear
			ElseIf e.Alt And e.KeyCode = Keys.L Then
				' Unlike Alt+F, Alt+L clears without checking the Clear button's permission.
				.Fields.FilterPanelClearButton.Select()
				.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
			End If
		End With
	End Sub

#End Region


	''' <summary>
	''' Initialises the grid on first use, then reloads only when needed. A reload is skipped only
	''' if the screen is initialised, the grid is not dirty and the cached grid data is still valid;
	''' otherwise the data binder refreshes it.
	''' </summary>
	Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
		If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
		If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then Exit Sub
		_cfg.DataBinder.Refresh_Grid()
	End Sub

#Region " EventLog.List - Grid - ButtonClick - for each button "

	''' <summary>
	''' Dispatches on the clicked button's name; only the edit button is handled, and any other name
	''' does nothing.
	''' </summary>
	Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

		Dim p_Result As ScreenResult

		With _cfg.Fields

			Select Case buttonName

				Case Fields.Grid_Columns.EditEventLogButton.Name

					' A row without an EventLogID has nothing to edit, so no dialog opens.
					If row.Value(Fields.Grid_Columns.EventLogID) Is Nothing Then Exit Sub

					' Opens the editor as a dialog, spawned with the row's EventLogID, and waits
					' for its ScreenResult.
					p_Result = App.MainForm.OpenDialog(
					 GetType(Editor.Configuration), New Editor.SpawnParameters With {.EventLogID = row.Value(Fields.Grid_Columns.EventLogID)})
					' The list reloads after any non-cancel result, and also after a cancel that
					' reports row-version validation. Only a plain cancel leaves the grid as it
					' was.
					If p_Result.Result <> DialogResult.Cancel OrElse p_Result.HasRowVersionValidation Then _cfg.Refresh()

			End Select

		End With

	End Sub

	''' <summary>
	''' Edits on double-click in two cases: when the edit button is enabled, or when it is read-only
	''' and is neither a data action nor modal.
	''' </summary>
	Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)

		With _cfg.Fields
			If Fields.Grid_Columns.EditEventLogButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
					OrElse (Fields.Grid_Columns.EditEventLogButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
					Not Fields.Grid_Columns.EditEventLogButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditEventLogButton.ControlPermissions.IsModal) Then
				' This literal must equal EditEventLogButton.Name for the Select Case in
				' Grid_ButtonClick to match; otherwise the double-click does nothing.
				Grid_ButtonClick(sender, "GRID_EDITEVENTLOGBUTTON", row)
			End If
		End With

	End Sub

#End Region

#Region " EventLog.List - FilterPanelButton_Click "

	Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

		With _cfg.Fields

			' Clearing the cached grid data before Refresh keeps the reload from reusing rows
			' fetched under the previous filter.
			Grid_DATA.CacheItem = Nothing

			' Set before Refresh so the flag is already true while the reload runs.
			_cfg.IsFilterButtonClicked = True

			_cfg.Refresh()

		End With

	End Sub

#End Region

#Region " EventLog.List - ClearFilterPanelButton_Click "

	Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

		With _cfg.Fields

			Grid_DATA.CacheItem = Nothing

			' Replaces the spawn parameters with a fresh instance, discarding any values the
			' screen was opened with.
			_cfg.SpawnParameters = New SpawnParameters()

			' The date filter resets to the current system date rather than to empty; every other
			' filter is emptied or unchecked.
			.EventDateFilterDatePicker.Value = RENNONOR.SysDateTime
			.FilterEventStatusIDFilterComboBox.SelectedValue = Nothing
			.SchedulerIDFilterComboBox.SelectedValue = Nothing
			.ScheduleIDFilterComboBox.SelectedValue = Nothing
			.JobIDFilterComboBox.SelectedValue = Nothing
			.IsScheduledFilterCheckBox.IsChecked = False
			.DBSearchTextFilterTextBox.Value = Nothing

			' The flag is cleared before Refresh, which is the reverse of FilterButton_Click.
			_cfg.IsFilterButtonClicked = False

			_cfg.Refresh()

		End With

	End Sub

#End Region

#Region " EventLog.List - CollapseFilterPanelButton_Click "

	Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

		' Collapses the filter panel, then starts the forward search for the next focusable
		' control from the content panel's first child control.
		App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

		_cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls.Item(0), True)

	End Sub

#End Region

#Region " EventLog.List - ExpandFilterPanelButton_Click "

	Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

		' After expanding, focus goes to the first filter so typing can begin immediately.
		App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

		_cfg.SelectFirstFilter()

	End Sub

#End Region

	Public Sub EventDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

		Try
			With _cfg.Fields

				' Filter validity is recalculated on every change, so an invalid filter
				' combination disables the Filter button at once.
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				' Any filter edit makes the cached grid data stale, whether or not the screen has
				' finished initialising.
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then ' filters may be changed from underlying screens after spawning
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			' A ScreenDataException keeps its own error type and user message. Any other exception
			' is recorded as ScreenUnhandledError, with the stack trace as parameter text.
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
		Finally
			' Runs whenever the abort flag is set, and passes this handler's name so the critical
			' error report shows where it happened.
			If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, , "EventDateFilterDatePicker_ValueChanged")
		End Try

	End Sub

	''' <summary>
	''' Follows the same validity, cache and visibility steps as the date handler; only the reported
	''' handler name differs.
	''' </summary>
	Public Sub FilterEventStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

		Try
			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then ' filters may be changed from underlying screens after spawning
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, , "FilterEventStatusIDFilterComboBox_SelectedValueChanged")
		End Try

	End Sub

	''' <summary>
	''' Cascades a scheduler change to two dependent filters. Schedule and Job are cleared, then
	''' their lists are reloaded for the chosen scheduler and rebound.
	''' </summary>
	Public Sub SchedulerIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

		Try
			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				' Retrieve ScheduleID data for specified SchedulerID
				.ScheduleIDFilterComboBox.SelectedValue = Nothing
				' The list is fetched for the current scheduler value, even when no scheduler is
				' selected.
				FILTER_PANEL_DATA.ScheduleID_CACHEITEM = RENNONOR.DataLayer.DBSchedule.Get(Nothing, .SchedulerIDFilterComboBox.SelectedValue)
				' A failed fetch throws ScreenDataException built from the cache item, which the
				' Catch below turns into abort-and-close.
				If Not FILTER_PANEL_DATA.ScheduleID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ScheduleID_CACHEITEM, False)

				' Initialise ScheduleID DropDownList
				WFSV.IsSuppressEvents = True
				' Rebinds with the events-suppressed flag raised, using SCHEDULEID as the value
				' and SCHEDULENAME as the text. The flag is raised only for this call.
				.ScheduleIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ScheduleID_CACHEITEM.Data, DBSchedule.Fields.SCHEDULEID,
																						 DBSchedule.Fields.SCHEDULENAME)
				WFSV.IsSuppressEvents = False
				' The dependency permission is enabled after every scheduler change, including a
				' change to no selection.
				.ScheduleIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

				' Retrieve JobID data for specified SchedulerID
				.JobIDFilterComboBox.SelectedValue = Nothing
				' Job data is filtered by scheduler only; the chosen schedule does not narrow it.
				FILTER_PANEL_DATA.JobID_CACHEITEM = RENNONOR.DataLayer.DBScheduleJob.Get(False, Nothing, Nothing, .SchedulerIDFilterComboBox.SelectedValue)
				If Not FILTER_PANEL_DATA.JobID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.JobID_CACHEITEM, False)

				' Initialise JobID DropDownList
				WFSV.IsSuppressEvents = True
				' Rebinds the job list the same way, using JOBID as the value and JOBDISPLAYNAME
				' as the text.
				.JobIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobID_CACHEITEM.Data, DBScheduleJob.Fields.JOBID,
																						 DBScheduleJob.Fields.JOBDISPLAYNAME)
				WFSV.IsSuppressEvents = False
				.JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

				' The cache is cleared only after both lists are rebound. An exception in either
				' fetch skips this and the visibility steps below.
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then ' filters may be changed from underlying screens after spawning
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, , "SchedulerIDFilterComboBox_SelectedValueChanged")
		End Try

	End Sub

	''' <summary>
	''' Uses the same validity, cache and visibility steps as the date handler, with no list
	''' cascade.
	''' </summary>
	Public Sub ScheduleIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

		Try
			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then ' filters may be changed from underlying screens after spawning
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, , "ScheduleIDFilterComboBox_SelectedValueChanged")
		End Try

	End Sub

	''' <summary>
	''' Uses the same validity, cache and visibility steps as the date handler.
	''' </summary>
	Public Sub JobIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

		Try
			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then ' filters may be changed from underlying screens after spawning
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, , "JobIDFilterComboBox_SelectedValueChanged")
		End Try

	End Sub

	''' <summary>
	''' Uses the same validity, cache and visibility steps, here run on each toggle of the scheduled
	''' check box.
	''' </summary>
	Public Sub IsScheduledFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

		Try
			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then ' filters may be changed from underlying screens after spawning
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, , "IsScheduledFilterCheckBox_ToggleStateChanged")
		End Try

	End Sub

	''' <summary>
	''' Runs on each text change, so validity and the cache reset are re-evaluated on every
	''' keystroke.
	''' </summary>
	Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

		Try
			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then ' filters may be changed from underlying screens after spawning
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, , "DBSearchTextFilterTextBox_TextChanged")
		End Try

	End Sub

	''' <summary>
	''' Checks the date against the picker's bounds when focus leaves, and clears an out-of-range
	''' value after telling the user. For example, with a minimum of 01/01/2000, entering 31/12/1999
	''' shows the minimum in dd/MM/yyyy form and sets the value to Nothing.
	''' </summary>
	Public Sub EventDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)

		With _cfg.Fields

			If .EventDateFilterDatePicker.Value < .EventDateFilterDatePicker.MinValue Then
				MessageBoxHelper.ShowOK($"* Event Date is before the minimum date ({ .EventDateFilterDatePicker.MinValue:dd/MM/yyyy})", False)
				.EventDateFilterDatePicker.Value = Nothing
			End If

			' Checked separately from the minimum, so each bound gets its own message.
			If .EventDateFilterDatePicker.Value > .EventDateFilterDatePicker.MaxValue Then
				MessageBoxHelper.ShowOK($"* Event Date is after the maximum date ({ .EventDateFilterDatePicker.MaxValue:dd/MM/yyyy})", False)
				.EventDateFilterDatePicker.Value = Nothing
			End If

		End With

	End Sub

End Class
End Namespace

#End Region
