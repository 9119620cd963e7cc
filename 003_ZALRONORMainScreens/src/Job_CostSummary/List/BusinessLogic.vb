' Handles user actions on a list screen of job cost summaries: keyboard shortcuts, grid refresh,
' the grid's view button and row double-click, the filter panel buttons, and changes to the filter
' controls. Every method works through the Configuration held in _cfg, using its Fields, its
' DataBinder, and flags such as IsInitialised and IsFilterButtonClicked. Changing any filter
' clears Grid_DATA.CacheItem, re-checks whether the Filter button is allowed, and hides the
' content panel until the user filters again. The Filter button then sets IsFilterButtonClicked
' and calls Refresh. When focus leaves a date picker, its value is checked against that picker's
' range.
Imports ZALRONOR.Common.Screens.Job_CostSummary.List
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base.MainForm
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Listboxes
Imports RalnoRo.WinForms.Controls.TreeView
Imports RalnoRo.WinForms.Helpers
Imports System.Windows.Forms


Namespace Job_CostSummary.List

	''' <summary>
	''' Event handlers for the screen; it keeps no state of its own beyond the shared Configuration.
	''' </summary>
	Public Class BusinessLogic

		''' <summary>
		''' Screen configuration given at construction; every handler reads and changes screen state
		''' only through it.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' Any tab change refreshes the whole screen through the configuration.
		''' </summary>
		Friend Sub TabChanged(sender As Object, e As EventArgs)

			_cfg.Refresh()

		End Sub

		Public Sub KeyDown(e As KeyEventArgs)

			With _cfg

				' ignore these keys - used for navigation
				If e.KeyCode = Keys.F11 Then Exit Sub
				If (e.Alt = True) And (e.KeyCode = Keys.C) Then Exit Sub

				' F4 toggles the filter panel. A zero-width expanded-filter column means the panel
				' is collapsed, so the expand button is highlighted; otherwise the collapse button
				' is.
				If e.KeyCode = Keys.F4 Then

					If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
						.Fields.FilterPanelExpandButton.Highlight()
					Else
						.Fields.FilterPanelCollapseButton.Highlight()
					End If

				ElseIf (e.Alt = True) And (e.KeyCode = Keys.F) Then

					' Alt+F runs the filter only when the Filter button's permission is Allow. The
					' handler is called with Nothing arguments because it does not use them.
					If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Allow Then
						.Fields.FilterPanelFilterButton.Select()
						.BusinessLogic.FilterButton_Click(Nothing, Nothing)
					End If

				ElseIf (e.Alt = True) And (e.KeyCode = Keys.L) Then

					' Alt+L clears the filters with no permission check, unlike Alt+F.
					.Fields.FilterPanelClearButton.Select()
					.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)

				End If

			End With

		End Sub

		''' <summary>
		''' Initialises the grid on first use, then reloads it only when the cached view cannot be
		''' reused.
		''' </summary>
		Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

			If Not _cfg.Fields.Grid.IsInitialised Then
				_cfg.Fields.Grid.Initialise()
			End If

			' By De Morgan, this reloads when the configuration is not initialised, or the grid is
			' dirty, or Grid_DATA is not valid. For example, initialised, clean and valid skips
			' the reload; a dirty grid alone forces it.
			If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then
				_cfg.DataBinder.Refresh_Grid()
			End If

		End Sub

		''' <summary>
		''' Dispatches grid button clicks by button name. Only the view button is handled; any other
		''' name does nothing.
		''' </summary>
		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

			With _cfg.Fields
				Select Case buttonName
					Case "GRID_VIEWJOB_COSTBUTTON"
						' Only JobID is checked for Nothing. ClientID is passed on as the row
						' holds it.
						If row(Fields.Grid_Columns.JobID) IsNot Nothing Then
							' Opens the job cost list screen, passing this row's client and job as
							' its spawn parameters.
							RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Job_Cost.List.Configuration), New Job_Cost.List.SpawnParameters With {.ClientID = row(Fields.Grid_Columns.ClientID), .JobID = row(Fields.Grid_Columns.JobID)}, False)
						End If
				End Select
			End With

		End Sub

		''' <summary>
		''' Double-clicking a row acts like pressing the view button, but only when that button's
		''' permissions would allow it.
		''' </summary>
		Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)

			With _cfg.Fields
				' Allowed when permission is Allow, or when it is Modal and the button is neither
				' a data action nor modal.
				If _
					(Fields.Grid_Columns.ViewJob_CostButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Allow) OrElse
					((Fields.Grid_Columns.ViewJob_CostButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Modal) AndAlso (Fields.Grid_Columns.ViewJob_CostButton.IsDataAction = False) AndAlso (Fields.Grid_Columns.ViewJob_CostButton.ControlPermissions.IsModal = False)) _
				Then
					Grid_ButtonClick(sender, "GRID_VIEWJOB_COSTBUTTON", row)
				End If
			End With

		End Sub

		''' <summary>
		''' Applies the current filters. The flag set here is what the content-hiding filter
		''' handlers reset.
		''' </summary>
		Public Sub FilterButton_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

				' The cached grid item is dropped before Refresh, so the refresh does not start
				' from the earlier cache entry.
				Grid_DATA.CacheItem = Nothing

				_cfg.IsFilterButtonClicked = True
				_cfg.Refresh()

			End With

		End Sub

		''' <summary>
		''' Resets every filter to empty, then refreshes with the filter flag cleared.
		''' </summary>
		Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

				Grid_DATA.CacheItem = Nothing

				' Replaces any parameters the screen was opened with by a new, empty set.
				_cfg.SpawnParameters = New SpawnParameters()

				.ClientIDFilterComboBox.SelectedValue = Nothing
				' The status combo is reset with -1 rather than Nothing, unlike the client combo.
				.JobStatusIDFilterComboBox.SelectedValue = -1
				.JobStartDateFromFilterDatePicker.Value = Nothing
				.JobStartDateToFilterDatePicker.Value = Nothing
				.JobCompletionDateFromFilterDatePicker.Value = Nothing
				.JobCompletionDateToFilterDatePicker.Value = Nothing

				_cfg.IsFilterButtonClicked = False
				_cfg.Refresh()

			End With

		End Sub

		''' <summary>
		''' Collapses the filter panel, then moves focus forward from the first control of the
		''' content panel.
		''' </summary>
		Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

			RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

			' The cast requires the content panel to be a TableLayoutPanel, and Controls(0)
			' requires it to hold at least one control.
			_cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

		End Sub

		''' <summary>
		''' Expands the filter panel and puts focus on the first filter control.
		''' </summary>
		Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

			RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

			_cfg.SelectFirstFilter()

		End Sub

		''' <summary>
		''' The client filter changed. It re-checks all filters, drops the cache and hides stale
		''' results. The five handlers after it follow the same pattern for the other filters.
		''' </summary>
		Public Sub ClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

			Try
				Try

					With _cfg.Fields

						' Filters_IsValid covers every filter, not just this one. The result
						' decides whether the Filter button is allowed or denied.
						If _cfg.DataBinder.Filters_IsValid Then
							.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allow
						Else
							.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Deny
						End If

						Grid_DATA.CacheItem = Nothing

						' Before initialisation, the flag and the content panel are left alone;
						' only the button permission and the cache are updated.
						If _cfg.IsInitialised Then
							_cfg.IsFilterButtonClicked = False
							_cfg.SetContentPanelVisibility(False)
						End If

					End With

				Catch ex As ScreenDataException

					' Screen data errors keep their own error type, parameter text and user
					' message when the screen is marked to abort.
					_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

				Catch ex As Exception

					' Any other failure is marked as an unhandled screen error, with the stack
					' trace in the parameter text and no user message.
					_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

				End Try
			Finally
				' Runs whether or not an exception occurred. It reports a critical error whenever
				' the abort flag is set, giving the source location and this handler's name.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job_CostSummary\Job_CostSummary.List\BusinessLogic.vb", "ClientIDFilterComboBox_SelectedValueChanged")
			End Try

		End Sub

		''' <summary>
		''' The status filter changed; same handling as the client filter.
		''' </summary>
		Public Sub JobStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

			Try
				Try

					With _cfg.Fields

						If _cfg.DataBinder.Filters_IsValid Then
							.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allow
						Else
							.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Deny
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

				End Try
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job_CostSummary\Job_CostSummary.List\BusinessLogic.vb", "JobStatusIDFilterComboBox_SelectedValueChanged")
			End Try

		End Sub

		''' <summary>
		''' The start-from date changed; same handling as the client filter.
		''' </summary>
		Public Sub JobStartDateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

			Try
				Try

					With _cfg.Fields

						If _cfg.DataBinder.Filters_IsValid Then
							.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allow
						Else
							.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Deny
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

				End Try
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job_CostSummary\Job_CostSummary.List\BusinessLogic.vb", "JobStartDateFromFilterDatePicker_ValueChanged")
			End Try

		End Sub

		''' <summary>
		''' The start-to date changed; same handling as the client filter.
		''' </summary>
		Public Sub JobStartDateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

			Try
				Try

					With _cfg.Fields

						If _cfg.DataBinder.Filters_IsValid Then
							.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allow
						Else
							.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Deny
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

				End Try
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job_CostSummary\Job_CostSummary.List\BusinessLogic.vb", "JobStartDateToFilterDatePicker_ValueChanged")
			End Try

		End Sub

		''' <summary>
		''' The completed-from date changed; same handling as the client filter.
		''' </summary>
		Public Sub JobCompletionDateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

			Try
				Try

					With _cfg.Fields

						If _cfg.DataBinder.Filters_IsValid Then
							.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allow
						Else
							.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Deny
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

				End Try
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job_CostSummary\Job_CostSummary.List\BusinessLogic.vb", "JobCompletionDateFromFilterDatePicker_ValueChanged")
			End Try

		End Sub

		''' <summary>
		''' The completed-to date changed; same handling as the client filter.
		''' </summary>
		Public Sub JobCompletionDateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

			Try
				Try

					With _cfg.Fields

						If _cfg.DataBinder.Filters_IsValid Then
							.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allow
						Else
							.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Deny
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

				End Try
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job_CostSummary\Job_CostSummary.List\BusinessLogic.vb", "JobCompletionDateToFilterDatePicker_ValueChanged")
			End Try

		End Sub

		''' <summary>
		''' On leaving the picker, a date outside its MinValue–MaxValue range triggers a message
		''' giving the limit as dd/MM/yyyy, and the value is cleared.
		''' </summary>
		Public Sub JobStartDateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)

			With _cfg.Fields

				If .JobStartDateFromFilterDatePicker.Value < .JobStartDateFromFilterDatePicker.MinValue Then
					MessageBoxHelper.ShowOK(String.Format("* Start From Date is before the minimum date ({0:dd/MM/yyyy})", .JobStartDateFromFilterDatePicker.MinValue), False)
					.JobStartDateFromFilterDatePicker.Value = Nothing
				End If

				' This runs after the minimum check, so it tests the value left by that check,
				' which may already have been cleared.
				If .JobStartDateFromFilterDatePicker.Value > .JobStartDateFromFilterDatePicker.MaxValue Then
					MessageBoxHelper.ShowOK(String.Format("* Start From Date is after the maximum date ({0:dd/MM/yyyy})", .JobStartDateFromFilterDatePicker.MaxValue), False)
					.JobStartDateFromFilterDatePicker.Value = Nothing
				End If

			End With

		End Sub

		''' <summary>
		''' Same range check for the start-to date picker, against its own limits.
		''' </summary>
		Public Sub JobStartDateToFilterDatePicker_Leave(sender As Object, e As EventArgs)

			With _cfg.Fields

				If .JobStartDateToFilterDatePicker.Value < .JobStartDateToFilterDatePicker.MinValue Then
					MessageBoxHelper.ShowOK(String.Format("* Start To Date is before the minimum date ({0:dd/MM/yyyy})", .JobStartDateToFilterDatePicker.MinValue), False)
					.JobStartDateToFilterDatePicker.Value = Nothing
				End If

				If .JobStartDateToFilterDatePicker.Value > .JobStartDateToFilterDatePicker.MaxValue Then
					MessageBoxHelper.ShowOK(String.Format("* Start To Date is after the maximum date ({0:dd/MM/yyyy})", .JobStartDateToFilterDatePicker.MaxValue), False)
					.JobStartDateToFilterDatePicker.Value = Nothing
				End If

			End With

		End Sub

		''' <summary>
		''' Same range check for the completed-from date picker.
		''' </summary>
		Public Sub JobCompletionDateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)

			With _cfg.Fields

				If .JobCompletionDateFromFilterDatePicker.Value < .JobCompletionDateFromFilterDatePicker.MinValue Then
					MessageBoxHelper.ShowOK(String.Format("* Completed From Date is before the minimum date ({0:dd/MM/yyyy})", .JobCompletionDateFromFilterDatePicker.MinValue), False)
					.JobCompletionDateFromFilterDatePicker.Value = Nothing
				End If

				If .JobCompletionDateFromFilterDatePicker.Value > .JobCompletionDateFromFilterDatePicker.MaxValue Then
					MessageBoxHelper.ShowOK(String.Format("* Completed From Date is after the maximum date ({0:dd/MM/yyyy})", .JobCompletionDateFromFilterDatePicker.MaxValue), False)
					.JobCompletionDateFromFilterDatePicker.Value = Nothing
				End If

			End With

		End Sub

		''' <summary>
		''' Same range check for the completed-to date picker. The first check can clear the value
		''' before the maximum test runs.
		''' </summary>
		Public Sub JobCompletionDateToFilterDatePicker_Leave(sender As Object, e As EventArgs)

			With _cfg.Fields

				If .JobCompletionDateToFilterDatePicker.Value < .JobCompletionDateToFilterDatePicker.MinValue Then
					MessageBoxHelper.ShowOK(String.Format("* Completed To Date is before the minimum date ({0:dd/MM/yyyy})", .JobCompletionDateToFilterDatePicker.MinValue), False)
					.JobCompletionDateToFilterDatePicker.Value = Nothing
				End If

				If .JobCompletionDateToFilterDatePicker.Value > .JobCompletionDateToFilterDatePicker.MaxValue Then
					MessageBoxHelper.ShowOK(String.Format("* Completed To Date is after the maximum date ({0:dd/MM/yyyy})", .JobCompletionDateToFilterDatePicker.MaxValue), False)
					.JobCompletionDateToFilterDatePicker.Value = Nothing
				End If

			End With

		End Sub

	End Class

End Namespace
