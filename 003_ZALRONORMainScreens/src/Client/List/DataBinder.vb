' Loads the client list screen's data through the data layer and pushes it into the screen
' controls reached through the shared configuration. Refresh_Grid fetches client rows for the
' current filter values, adds status columns, merges the grid's pending error rows back in, and
' rebinds the grid. RefreshMainFilters reloads the filter combo boxes, and sets default filter
' values only while the configuration is not yet initialised. ReportTab_BindReport builds the
' Excel report from the same filter values. A failed data-layer fetch raises ScreenDataException
' before any control is rebound.
Option Explicit On

Imports ZALRONOR.Common
Imports ZALRONOR.Main
Imports ZALRONOR.Main.Screens.Client.List
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports System.Linq
Imports System.Collections.Generic

Namespace Client.List
	Public Class DataBinder

		''' <summary>
		''' Shared configuration that gives access to the screen fields, the initialisation state
		''' and the spawn parameters.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Property IsDirty As Boolean = False

		Public Sub New(configuration As Configuration)
			_cfg = configuration
		End Sub

		Public Sub Refresh_Grid()
			With _cfg.Fields
				Grid_DATA.CacheItem = Helpers.RENNONOR.DataLayer.Client_List.Get(.DBSearchTextFilterTextBox.Value, .AccountManagerUIDFilterComboBox.SelectedValue, .ClientTypeIDFilterComboBox.SelectedValue, .IsActiveFilterCheckBox.IsChecked.Value)
				If Not Grid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem, False)
				.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
				Dim dt As DataTable = Grid_DATA.CacheItem.Data
				' Defaults give every fetched row a valid, not deleted, unchanged and error-free
				' state. The error-row merge below copies values by position through ItemArray, so
				' these columns must line up with the columns of ErrorData.
				With dt.Columns
					.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
				End With
				If Not .Grid.ErrorData Is Nothing Then
					Dim nonMatchingRows As List(Of String) = New List(Of String)
					For Each rowWithError As DataRow In .Grid.ErrorData.Rows
						Dim id As Int32? = rowWithError.Field(Of Int32?)(Fields.Grid_Columns.ClientID.ColumnName)
						If id.HasValue Then
							' Rows are matched on ClientID. Example: an error row with ClientID 7
							' replaces the fetched row that has ClientID 7.
							Dim matchingRows = From row As DataRow In dt.Rows Where row.Field(Of Int32?)(Fields.Grid_Columns.ClientID.ColumnName) = id Select row
							' If the client is no longer in the fresh result, its error text is
							' collected so it can be reported to the user.
							If Not matchingRows.Any Then
								nonMatchingRows.Add($"{Fields.Grid_Columns.ClientID.ColumnName}: {id}{vbNewLine & rowWithError.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)}")
							Else
								Dim matchingRow As DataRow = matchingRows(0)
								Dim index As Int32 = dt.Rows.IndexOf(matchingRow)
								' Overwrites the fetched values with the error row's values,
								' including its error flag and text.
								dt.Rows(index).ItemArray = rowWithError.ItemArray
							End If
						Else
							' An error row without a ClientID cannot be matched, so it is added at
							' the top of the grid.
							Dim row As DataRow = dt.NewRow
							row.ItemArray = rowWithError.ItemArray
							dt.Rows.InsertAt(row, 0)
						End If
					Next
					If (nonMatchingRows.Count > 0) Then
						MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, nonMatchingRows.ToArray)}", False)
					End If
					' Shows the error button only if at least one error row reached the grid.
					' Example: 3 error rows with 1 unmatched leaves 2 shown, so the button is
					' visible. With 3 of 3 unmatched, the button is hidden.
					If .Grid.ErrorData.Rows.Count > nonMatchingRows.Count Then
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.RowButtonVisible
					Else
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
					End If
					' The merged error rows count as pending changes, so the grid is marked dirty.
					.Grid.IsDirty = True
				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
					.Grid.IsDirty = False
				End If
				' Clears ErrorData so the same errors are not merged again on the next refresh.
				.Grid.ErrorData = Nothing
				.Grid.RefreshGrid(dt, Nothing)
				.Grid.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Sub RefreshMainFilters()
			With _cfg.Fields
				' Stops event handlers from reacting to the programmatic filter changes. The
				' Finally block turns events back on even if a fetch throws.
				WFSV.IsSuppressEvents = True
				Try
				' Clears the filters only on the first load, so later refreshes keep the user's
				' choices.
				If Not _cfg.IsInitialised Then
					.ClientTypeIDFilterComboBox.SelectedValue = Nothing
					.AccountManagerUIDFilterComboBox.SelectedValue = Nothing
					.IsActiveFilterCheckBox.IsChecked = False
					.DBSearchTextFilterTextBox.Value = Nothing
				End If
				FILTER_PANEL_DATA.ClientTypeID_CACHEITEM = Helpers.RENNONOR.DataLayer.ClientType.Get(False)
				If Not FILTER_PANEL_DATA.ClientTypeID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ClientTypeID_CACHEITEM, False)
				.ClientTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientTypeID_CACHEITEM.Data, DAL.Silos.ClientType.Fields.CLIENTTYPEID, DAL.Silos.ClientType.Fields.CLIENTTYPENAME)
				FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM = Helpers.RENNONOR.DataLayer.DBUser_List.Get(Nothing, False, True, Nothing, False, False)
				If Not FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM, False)
				.AccountManagerUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM.Data, DAL.Silos.DBUser_List.Fields.DBUSERID, DAL.Silos.DBUser_List.Fields.DISPLAYNAME)
				If Not _cfg.IsInitialised Then
					' The Active filter defaults to checked unless the screen was opened with a
					' spawn call value.
					If Not _cfg.SpawnParameters.HasSpawnCallValue Then
						.IsActiveFilterCheckBox.IsChecked = True
					End If
				End If
				Finally
				WFSV.IsSuppressEvents = False
				End Try
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				End If
			End With
		End Sub

		''' <summary>
		''' Always returns True, so the filter button is always set to Enabled.
		''' </summary>
		Public Function Filters_IsValid() As Boolean
			With _cfg.Fields
				Return True
			End With
		End Function

		Public Sub ReportTab_BindReport()
			With _cfg.Fields
				Try
					.Report_TabReport = New Reports.Client.Excel.Report(.ClientTypeIDFilterComboBox.SelectedValue, .AccountManagerUIDFilterComboBox.SelectedValue, .IsActiveFilterCheckBox.IsChecked.Value, .DBSearchTextFilterTextBox.Value)
				Catch ex As Common.Structures.CacheItemException
					.Report_TabReport = Nothing
					MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
				End Try
			End With
		End Sub

	End Class
End Namespace
