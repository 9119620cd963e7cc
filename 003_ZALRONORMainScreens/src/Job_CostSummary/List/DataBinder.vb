' Loads job cost summary rows into the list screen's grid from the current filter values, merges
' any held error rows back into the loaded table, and manages the filter panel lookups and report.
' Each method works on the controls in the shared configuration's Fields, and loaded data is
' cached in Grid_DATA and FILTER_PANEL_DATA. RefreshMainFilters resets and binds the filters, then
' calls Filters_IsValid through the configuration's DataBinder to enable or disable the filter
' button. Refresh_Grid and ReportTab_BindReport both read the same filter controls, so the grid
' and the report use the same criteria.
Imports Telerik.WinControls.UI

Imports ZALRONOR.Main.Screens.Job_CostSummary.List.Fields.Grid_Columns

Namespace Job_CostSummary.List

	Public Class DataBinder

		''' <summary>
		''' Shared screen configuration supplying the field controls, initialisation state, spawn
		''' parameters and the DataBinder used by RefreshMainFilters.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Separate from .Grid.IsDirty, which is the flag Refresh_Grid sets.
		''' </summary>
		Public Property IsDirty As Boolean = False



		Public Sub New(configuration As Configuration)
			_cfg = configuration
		End Sub


		Public Sub Refresh_Grid()

			With _cfg.Fields

				'Bind Grid
				Grid_DATA.CacheItem = Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.Get(.JobCompletionDateFromFilterDatePicker.Value, .JobCompletionDateToFilterDatePicker.Value, .JobStartDateFromFilterDatePicker.Value, .JobStartDateToFilterDatePicker.Value, .ClientIDFilterComboBox.SelectedValue, .JobStatusIDFilterComboBox.SelectedValue)
				' A failed load throws here, before any column, error merge or grid refresh, so
				' the grid keeps its previous content.
				If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False)
				' The permission type is only set here; ApplyPermissionType at the end of the
				' method applies it after the grid is refreshed.
				.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enable

				'Create Extra Columns
				Dim table As DataTable = Grid_DATA.CacheItem.Data
				With table
					' Rows made later with NewRow, such as the inserted error rows below, take
					' these defaults.
					.Columns.Add(New DataColumn(COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					.Columns.Add(New DataColumn(COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					.Columns.Add(New DataColumn(COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					.Columns.Add(New DataColumn(COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					.Columns.Add(New DataColumn(COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
				End With

				'Bind Error Data
				If .Grid.ErrorData IsNot Nothing Then

					'ERROR DATA EXISTS
					Dim invalidRowIds As New List(Of String)

					'Loop Error Rows
					For Each errorRow As DataRow In .Grid.ErrorData.Rows

						'Look For Matching Row Id
						Dim errorJobID As Integer? = errorRow.Field(Of Integer?)(JobID.ColumnName)
						' Error rows with a JobID belong to existing rows and are matched by id;
						' rows with a null JobID are new unsaved rows.
						If errorJobID IsNot Nothing Then

							'ROW EXISTS
							Dim matchingDataRows = table.Rows.Cast(Of Object).Select(Function(row) DirectCast(row, DataRow)).Where(Function(row) row.Field(Of Integer?)(JobID.ColumnName) = errorJobID)
							Dim matchingRows = matchingDataRows.Select(Function(row) row)

							'Row Doesn't Exist
							If Not matchingRows.Any Then
								' For example, an error row with JobID 42 and no matching loaded
								' row adds the JobID column name, ": 42", a new line and that
								' row's error text.
								invalidRowIds.Add($"{JobID.ColumnName}: {errorJobID}{vbNewLine & errorRow.Field(Of String)(COLUMN_ERRORTEXT.ColumnName)}")
							Else
								' The first matching loaded row gets all of the error row's
								' values, so the held edits and error flags replace the fresh
								' data; the error table's columns must line up with this table,
								' including the five added columns.
								table.Rows(table.Rows.IndexOf(matchingRows(0))).ItemArray = errorRow.ItemArray
							End If

						Else

							'ADD TO BEGINNING OF SOURCE DATA FOR SAVE
							Dim newRow As DataRow = table.NewRow
							newRow.ItemArray = errorRow.ItemArray
							' Index 0 places the new unsaved rows above the loaded rows.
							table.Rows.InsertAt(newRow, 0)

						End If
					Next

					'SHOW WARNING
					If invalidRowIds.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, invalidRowIds.ToArray)}", False)

					'RESET GRID CONTENT BUTTON
					If .Grid.ErrorData.Rows.Count > invalidRowIds.Count Then
						' Example: 3 error rows with 1 unmatched gives 3 > 1, so the error button
						' becomes ReadOnly; if every error row was unmatched it is disabled.
						COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
					Else
						COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disable
					End If

					'DIRTY
					.Grid.IsDirty = True

				Else

					'RESET GRID CONTENT BUTTON
					COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disable

					'CLEAR DIRTY
					.Grid.IsDirty = False

				End If

				'Refresh Grid
				.Grid.ErrorData = Nothing
				' Clearing ErrorData first means the next refresh does not merge the same error
				' rows again.
				.Grid.RefreshGrid(table, Nothing)
				.Grid.ControlPermissions.ApplyPermissionType()

			End With

		End Sub

		''' <summary>
		''' Resets the filters on first load, reloads both combobox lookups and sets the filter
		''' button's permission.
		''' </summary>
		Public Sub RefreshMainFilters()

			With _cfg.Fields

				'Suppress Events
				RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
				' Finally lifts event suppression even when a lookup load throws.
				Try

				'Reset Value
				If Not _cfg.IsInitialised Then

					'Set Inputs
					.ClientIDFilterComboBox.SelectedValue = Nothing
					' Values are cleared only before initialisation, so later calls keep the
					' user's filter choices.
					.JobStatusIDFilterComboBox.SelectedValue = Nothing
					.JobStartDateFromFilterDatePicker.Value = Nothing
					.JobStartDateToFilterDatePicker.Value = Nothing
					.JobCompletionDateFromFilterDatePicker.Value = Nothing
					.JobCompletionDateToFilterDatePicker.Value = Nothing

				End If

				'Return Combobox Lookups
				FILTER_PANEL_DATA.ClientID_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.Get(False)
				If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM, False)

				'Bind Client Id Combobox To Lookup
				.ClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data, Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID, Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)

				'Return Combobox Lookups
				FILTER_PANEL_DATA.JobStatusID_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.JobStatus.Get
				If Not FILTER_PANEL_DATA.JobStatusID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.JobStatusID_CACHEITEM, False)

				'Bind Job Status Id Combobox To Lookup
				.JobStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobStatusID_CACHEITEM.Data, Common.DAL.Silos.JobStatus.Fields.JOBSTATUSID, Common.DAL.Silos.JobStatus.Fields.JOBSTATUSNAME)

				'Default Job Status
				If Not _cfg.IsInitialised Then
					' The -1 default is skipped when the screen was opened with a spawn call
					' value.
					If Not _cfg.SpawnParameters.HasSpawnCallValue Then .JobStatusIDFilterComboBox.SelectedValue = -1
				End If

				Finally
				'Unsuppress Events
				RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
				End Try

				'Test If Enough Inputs
				If _cfg.DataBinder.Filters_IsValid Then
					' This check runs after the Finally, once events are no longer suppressed.
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disable
				End If

			End With

		End Sub

		''' <summary>
		''' Empty date pickers pass. The result is False as soon as any picker value lies outside
		''' that picker's own MinValue..MaxValue; From and To dates are not compared with each
		''' other.
		''' </summary>
		Public Function Filters_IsValid() As Boolean

			With _cfg.Fields

				If .JobStartDateFromFilterDatePicker.Value IsNot Nothing AndAlso .JobStartDateFromFilterDatePicker.Value < .JobStartDateFromFilterDatePicker.MinValue Then Return False
				If .JobStartDateFromFilterDatePicker.Value IsNot Nothing AndAlso .JobStartDateFromFilterDatePicker.Value > .JobStartDateFromFilterDatePicker.MaxValue Then Return False
				If .JobStartDateToFilterDatePicker.Value IsNot Nothing AndAlso .JobStartDateToFilterDatePicker.Value < .JobStartDateToFilterDatePicker.MinValue Then Return False
				If .JobStartDateToFilterDatePicker.Value IsNot Nothing AndAlso .JobStartDateToFilterDatePicker.Value > .JobStartDateToFilterDatePicker.MaxValue Then Return False
				If .JobCompletionDateFromFilterDatePicker.Value IsNot Nothing AndAlso .JobCompletionDateFromFilterDatePicker.Value < .JobCompletionDateFromFilterDatePicker.MinValue Then Return False
				If .JobCompletionDateFromFilterDatePicker.Value IsNot Nothing AndAlso .JobCompletionDateFromFilterDatePicker.Value > .JobCompletionDateFromFilterDatePicker.MaxValue Then Return False
				If .JobCompletionDateToFilterDatePicker.Value IsNot Nothing AndAlso .JobCompletionDateToFilterDatePicker.Value < .JobCompletionDateToFilterDatePicker.MinValue Then Return False
				If .JobCompletionDateToFilterDatePicker.Value IsNot Nothing AndAlso .JobCompletionDateToFilterDatePicker.Value > .JobCompletionDateToFilterDatePicker.MaxValue Then Return False

				Return True

			End With

		End Function


		Public Sub ReportTab_BindReport()

			With _cfg.Fields

				'Bind Report To Data Controller
				Try
					' The report is built from the filters' selected text and values; a
					' CacheItemException clears the report and shows its user message, while other
					' exceptions propagate.
					.Report_TabReport = New Common.Reports.Job_CostSummary.PDF.Report(.ClientIDFilterComboBox.SelectedText, .ClientIDFilterComboBox.SelectedValue, .JobStatusIDFilterComboBox.SelectedText, .JobStatusIDFilterComboBox.SelectedValue, .JobStartDateFromFilterDatePicker.Value, .JobStartDateToFilterDatePicker.Value, .JobCompletionDateFromFilterDatePicker.Value, .JobCompletionDateToFilterDatePicker.Value)
				Catch cx As Common.Structures.CacheItemException
					.Report_TabReport = Nothing
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(cx.UserErrorMessage, False)
				End Try

			End With

		End Sub


	End Class

End Namespace
