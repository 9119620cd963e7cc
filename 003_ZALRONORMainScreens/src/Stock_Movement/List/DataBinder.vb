' Loads stock movement records into an editable grid using the values of a set of filter controls,
' prepares those filters, checks them, and builds a report from the same values.
' RefreshMainFilters fills the lookup combo boxes and applies defaults or spawn parameters on the
' first run. It then enables the filter button only if Filters_IsValid, which ends by calling
' Filters_IsSelected. Refresh_Grid queries with the current filter values and merges in any error
' rows left on the grid by an earlier failed save before rebinding. State is shared through
' _cfg.Fields and the Grid_DATA and FILTER_PANEL_DATA cache items.
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Library
Imports ZALRONOR.Common.Reports.StockHistory.Excel
Imports ZALRONOR.Main.Permissions
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers

Namespace Stock_Movement.List
Public Class DataBinder

	''' <summary>
	''' Gives access to the screen's controls, its initialisation flag, the spawn parameters and the
	''' DataBinder used for filter validation.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	Public Property IsDirty As Boolean = False

	Public Sub New(configuration As Configuration)
		_cfg = configuration
	End Sub

	''' <summary>
	''' Order matters: query, add the bookkeeping columns, merge error rows, clear ErrorData, then
	''' bind, so the merged rows and flags reach the grid in one refresh.
	''' </summary>
	Public Sub Refresh_Grid()
		With _cfg.Fields

			' IsCurrentFilterCheckBox.IsChecked must hold a value here because .Value is read
			' directly.
			Grid_DATA.CacheItem = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement.Get(.DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .IsCurrentFilterCheckBox.IsChecked.Value, .LocationIDFilter, .MovementTypeIDFilterComboBox.SelectedValue, .ProductIDFilterComboBox.SelectedValue, .ProductionListNoFilterTextBox.Value, .ProductTypeIDFilterComboBox.SelectedValue, .PurchaseOrderNoFilterTextBox.Value, .StockLocationIDFilterComboBox.SelectedValue, Nothing, .StockTakeNoFilterTextBox.Value)

			' Throwing here happens before the grid is touched, so a failed load leaves the
			' previous rows and ErrorData in place.
			If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False)

			'Grid permissions
			.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Execute

			'load the data table with any error columns
			Dim gridData As DataTable = Grid_DATA.CacheItem.Data
			' Each freshly loaded row starts valid, not deleted, unchanged and without error. Rows
			' are copied by ItemArray, which is positional, so ErrorData must have the same
			' columns in the same order as gridData after these five are added.
			gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
			gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})


			'zz update rows in grid data table for existing error rows


			If .Grid.ErrorData IsNot Nothing Then
				' Collects a message for each error row whose MovementID is no longer in the
				' reloaded data.
				Dim ErrorReconciliationList = New List(Of String)

				For Each row As DataRow In .Grid.ErrorData.Rows
					' A null MovementID marks a row that was never stored, so it has nothing to
					' match.
					Dim ErrorRowMovementID = row.Field(Of Int32?)(Fields.Grid_Columns.MovementID.ColumnName)

					If ErrorRowMovementID IsNot Nothing Then
						' With nullable equality, a reloaded row with a null MovementID yields
						' Nothing and never matches.
						Dim correspondingRows = From targetRow As DataRow In CType(gridData.Rows, IEnumerable) Where targetRow.Field(Of Int32?)(Fields.Grid_Columns.MovementID.ColumnName) = ErrorRowMovementID Select targetRow

						' The message shows the ID and that row's error text.
						If Not correspondingRows.Any Then
							'error row no longer exists
							ErrorReconciliationList.Add($"{Fields.Grid_Columns.MovementID.ColumnName}: {ErrorRowMovementID}{vbCrLf & row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)}")
						Else
							'error row does exist, update the values to current database values
							'to avoid problems with the column order we assign by ItemArray
							Dim targetRowIndex = gridData.Rows.IndexOf(correspondingRows(0))
							' This overwrites every column of the reloaded row with the error
							' row's values, so its pending edits and error flags replace what was
							' just read.
							gridData.Rows(targetRowIndex).ItemArray = row.ItemArray
						End If
					Else
						'row may have not have saved correctly the first time & is being re-inserted
						Dim newData = gridData.NewRow
						' Each unstored row is inserted at index 0. Error rows A then B with null
						' IDs therefore end up shown as B, A at the top.
						newData.ItemArray = row.ItemArray
						gridData.Rows.InsertAt(newData, 0)
					End If
				Next

				' Shown once with all unmatched rows joined, and only when at least one is
				' unmatched.
				If ErrorReconciliationList.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, ErrorReconciliationList.ToArray())}", False)

				' The error button is shown only if some error row was placed on the grid. For
				' example, 3 error rows with 1 unmatched gives 3 > 1, so Read; 2 rows both
				' unmatched gives Hidden.
				If .Grid.ErrorData.Rows.Count > ErrorReconciliationList.Count Then
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				End If
				' When the grid holds unsaved rows, it must stay dirty until they are saved or
				' discarded.
				.Grid.IsDirty = .Grid.ErrorData.Rows.Count > ErrorReconciliationList.Count
			Else
				' With no pending errors, the button is hidden and nothing is unsaved.
				Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				.Grid.IsDirty = False
			End If

			' Cleared so the next refresh does not merge the same error rows again.
			.Grid.ErrorData = Nothing

			.Grid.RefreshGrid(gridData, Nothing)

			'final control permissions refresh
			.Grid.ControlPermissions.ApplyPermissionType()
		End With
	End Sub

	Public Sub RefreshMainFilters()
		With _cfg.Fields
			'zz suppress events so it doesn't try to repaint every time a value is set or reset
			Settings.WFSV.IsSuppressEvents = True
			Try

			' On the first run every filter is cleared before defaults or spawn values are
			' applied.
			If Not _cfg.IsInitialised Then
				.StockLocationIDFilterComboBox.SelectedValue = Nothing
				.ProductTypeIDFilterComboBox.SelectedValue = Nothing
				.ProductIDFilterComboBox.SelectedValue = Nothing
				.MovementTypeIDFilterComboBox.SelectedValue = Nothing
				.DateFromFilterDatePicker.Value = Nothing
				.DateToFilterDatePicker.Value = Nothing
				.StockTakeNoFilterTextBox.Value = Nothing
				.ProductionListNoFilterTextBox.Value = Nothing
				.PurchaseOrderNoFilterTextBox.Value = Nothing
				.IsCurrentFilterCheckBox.IsChecked = False
				.LocationIDFilter = Nothing
			End If

			' The lookups are reloaded and the combo boxes re-initialised on every call, not only
			' the first.
			FILTER_PANEL_DATA.StockLocationID_CACHEITEM = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockLocation.Get(False, Nothing)

			If Not FILTER_PANEL_DATA.StockLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockLocationID_CACHEITEM, False)

			.StockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockLocationID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, ZALRONOR.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)

			' Spawn values are applied only on the first run; later calls keep what the user
			' selected.
			If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .StockLocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.StockLocationID

			FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductType.Get(False, False)

			If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM, False)

			.ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPEID, ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPENAME)

			If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .ProductTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProductTypeID

			FILTER_PANEL_DATA.MovementTypeID_CACHEITEM = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.MovementType.Get

			If Not FILTER_PANEL_DATA.MovementTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.MovementTypeID_CACHEITEM, False)

			.MovementTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MovementTypeID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.MovementType.Fields.MOVEMENTTYPEID, ZALRONOR.Common.DAL.Silos.MovementType.Fields.MOVEMENTTYPENAME)

			If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .StockTakeNoFilterTextBox.Value = _cfg.SpawnParameters.StockTakeNo

			If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .ProductionListNoFilterTextBox.Value = _cfg.SpawnParameters.ProductionListNo

			If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .PurchaseOrderNoFilterTextBox.Value = _cfg.SpawnParameters.PurchaseOrderNo

			' Without spawn values the defaults are the current flag checked and the depot
			' location. This alone satisfies Filters_IsSelected through LocationIDFilter.
			If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsCurrentFilterCheckBox.IsChecked = True

			If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .IsCurrentFilterCheckBox.IsChecked = _cfg.SpawnParameters.IsCurrent

			If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .LocationIDFilter = ZALRONOR.Common.DAL.Constants.Enums.Location.ZALRONORDepot

			' The product list depends on the chosen product type. Without a type, the product
			' combo is not loaded and is set to Read, and a spawned ProductID is not applied.
			If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
				FILTER_PANEL_DATA.ProductID_CACHEITEM = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.Get(False, .ProductTypeIDFilterComboBox.SelectedValue)

				If Not FILTER_PANEL_DATA.ProductID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductID_CACHEITEM, False)

				.ProductIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTID, ZALRONOR.Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTNAMEANDCODE)

				If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .ProductIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProductID

				.ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Execute
			Else
				.ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
			End If

			Finally
			'refresh events so it repaints
			Settings.WFSV.IsSuppressEvents = False
			End Try

			'enable/disable the filter button depending on if filters are valid
			If _cfg.DataBinder.Filters_IsValid Then
				' This is reached only if the block above did not throw. The check goes through
				' the configuration's DataBinder and also updates the validation label.
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Execute
			Else
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
			End If
		End With
	End Sub

	''' <summary>
	''' Each range check is skipped when its control is empty, so empty filters never fail here. The
	''' first failing check returns False before Filters_IsSelected runs, which leaves its label
	''' unchanged.
	''' </summary>
	Public Function Filters_IsValid() As Boolean
		With _cfg.Fields
			'check various numeric values are within range specified by defaults in the database
			If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then Return False
			If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then Return False
			If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then Return False
			If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then Return False

			If .StockTakeNoFilterTextBox.Value IsNot Nothing AndAlso .StockTakeNoFilterTextBox.Value < .StockTakeNoFilterTextBox.MinValue Then Return False
			If .StockTakeNoFilterTextBox.Value IsNot Nothing AndAlso .StockTakeNoFilterTextBox.Value > .StockTakeNoFilterTextBox.MaxValue Then Return False
			If .ProductionListNoFilterTextBox.Value IsNot Nothing AndAlso .ProductionListNoFilterTextBox.Value < .ProductionListNoFilterTextBox.MinValue Then Return False
			If .ProductionListNoFilterTextBox.Value IsNot Nothing AndAlso .ProductionListNoFilterTextBox.Value > .ProductionListNoFilterTextBox.MaxValue Then Return False
			If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then Return False
			If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then Return False

			'check something has been selected otherwise database common runs slow
			If Not Filters_IsSelected() Then Return False
		End With

		'must be valid
		Return True
	End Function

	''' <summary>
	''' The label is cleared first and returns on the first non-empty filter. The message is set
	''' only when every filter is empty.
	''' </summary>
	Public Function Filters_IsSelected() As Boolean
		With _cfg.Fields
			'check something has been selected otherwise database common runs slow
			.Filter_ValidationLabel.Caption = ""
			If .StockLocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
			If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
			If .ProductIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
			If .MovementTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
			If .DateFromFilterDatePicker.Value IsNot Nothing Then Return True
			If .DateToFilterDatePicker.Value IsNot Nothing Then Return True
			If .StockTakeNoFilterTextBox.Value IsNot Nothing Then Return True
			If .ProductionListNoFilterTextBox.Value IsNot Nothing Then Return True
			If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing Then Return True
			' Checked is the default, so only an unchecked box counts as a filter. A null
			' IsChecked gives Nothing from the comparison, which the If treats as False.
			If Not .IsCurrentFilterCheckBox.IsChecked = True Then Return True
			If .LocationIDFilter IsNot Nothing Then Return True

			.Filter_ValidationLabel.Caption = "Please select at least one filter"
		End With
		Return False
	End Function

	Public Sub ReportTab_BindReport()
		'show excel
		With _cfg.Fields
			Try
				' The report takes the same filter values as the grid query, and IsChecked must
				' again hold a value.
				.Report_TabReport = New Report(.StockLocationIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedValue, .ProductIDFilterComboBox.SelectedValue, .MovementTypeIDFilterComboBox.SelectedValue, .DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .StockTakeNoFilterTextBox.Value, .ProductionListNoFilterTextBox.Value, .PurchaseOrderNoFilterTextBox.Value, .IsCurrentFilterCheckBox.IsChecked.Value, .LocationIDFilter)
			Catch ex As CacheItemException
				' Only CacheItemException is handled by clearing the report and showing its user
				' message; other exceptions propagate to the caller.
				.Report_TabReport = Nothing
				MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
			End Try
		End With
	End Sub

End Class
End Namespace
