' Loads and saves the supplier-product list screen held in the Configuration passed to the
' constructor, whose Fields give every control touched here. RefreshMainFilters fills the filter
' combos and applies defaults or spawn values. Refresh_Grid reads those filter controls, fetches
' the matching rows, adds the hidden state columns and merges back any rows that failed the last
' save. Grid_Save sends deletes and then changed rows one by one, copying failures into
' Grid.ErrorData, which the next Refresh_Grid consumes and clears. ReportTab_BindReport builds the
' report object from the same filter values.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Reports.SupplierProduct.Excel
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.DAL.Silos.Supplier_SimpleList
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Reports.SupplierPrice.Excel
Imports RalnoRo.WinForms.Controls.Grids
Imports ZALRONOR.Common.DAL.Silos.SupplierProduct
Imports System.Linq
Imports ZALRONOR.Common.Helpers

Namespace SupplierProduct.List
	''' <summary>
	''' Keeps no row data of its own besides the configuration; lookup results go to Grid_DATA and
	''' FILTER_PANEL_DATA, and every failed data-layer read becomes a ScreenDataException instead of
	''' partial data.
	''' </summary>
	Public Class DataBinder
		Private ReadOnly _cfg As Configuration
		Public Property IsDirty() As Boolean = False

#Region " INSTRUCTION: Subqueries Combos on Grids "
		' INSTRUCTION: Asign a unique <GridName>_CACHEITEM Global var for each combobox in the Grid - don't fight the Global wiz
#End Region
#Region " INSTRUCTION: Combos on Grids "
		' INSTRUCTION: Asign a unique <GridName>_CACHEITEM Global var for each combobox in the Grid - don't fight the Global wiz
#End Region

		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration
		End Sub

		''' <summary>
		''' Lookup data for the combo columns is loaded before the rows, and any failed read throws
		''' before RefreshGrid runs, so the grid keeps its old contents on error.
		''' </summary>
		Public Sub Refresh_Grid()
			With _cfg.Fields
				' Set up Combos on 'Child' Lookup dictionaries
				RefreshGridCombos_Grid()

				RefreshGridCombos_Grid()

				' The six filter values are read straight from the filter panel, so
				' RefreshMainFilters must have set them up first; Filters_IsValid is not consulted
				' here.
				Grid_DATA.CacheItem = DataLayer.SupplierProduct.Get(.DBSearchTextFilterTextBox.Value, .IsActiveFilterCheckBox.IsChecked, .IsProductActiveFilter, .ProductIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedValue, .SupplierIDFilterComboBox.SelectedValue)
				If Not Grid_DATA.CacheItem.Success Then
					Throw New Structures.ScreenDataException(Grid_DATA.CacheItem)
				End If

				.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

				' CacheItem.Data gives a new copy on each read, so the grid's table is taken once.
				Dim data As DataTable = Grid_DATA.CacheItem.Data
				' Add 'hidden' cols to grid datatable
				With data
					' Standard hidden cols: 
					.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					' ERRORFLAG and ERRORTEXT start cleared; Grid_Save sets them on a failed row,
					' and they return through ErrorData below.
					.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
				End With

				' Add Errors back to grid  (Only available to some grids)
				If Not .Grid.ErrorData Is Nothing Then
					' Collects a readable entry for each error row whose SupplierProductID is no
					' longer in the fresh data; its count decides the button and dirty state
					' below.
					Dim key As New List(Of String)
					For Each row As DataRow In .Grid.ErrorData.Rows
						' Rows that were never saved have no SupplierProductID, which splits the
						' two cases below.
						Dim guid = row.Field(Of Integer?)(Fields.Grid_Columns.SupplierProductID.ColumnName)
						Select Case True
							Case guid.HasValue
								Dim newRows = From gridRow As DataRow In data.Rows
											  Where gridRow.Field(Of Integer?)(Fields.Grid_Columns.SupplierProductID.ColumnName) = guid
											  Select gridRow
								If newRows.Any Then
									' The fresh row is overwritten wholesale by the failed row, so
									' the user's unsaved values and error text replace what the
									' database returned; this needs the error row's columns in the
									' same order as data, which Grid_Save gets by cloning the grid
									' table.
									data.Rows(data.Rows.IndexOf(newRows(0))).ItemArray = row.ItemArray
								Else
									key.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.SupplierProductID.ColumnName, guid, vbNewLine & row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
								End If

							Case Else
								' A failed row without an ID has nothing to replace, so it is
								' re-added at the top of the grid.
								Dim newRow As DataRow = data.NewRow
								newRow.ItemArray = row.ItemArray
								data.Rows.InsertAt(newRow, 0)
						End Select
					Next
					If key.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, key.ToArray)))

					' Example: 3 error rows with 1 unmatched gives 3 > 1, so the error button
					' shows and the grid stays dirty; if all 3 are unmatched, no flagged row is on
					' the grid, so the button hides and IsDirty is False while inserts stay
					' disabled.
					If .Grid.ErrorData.Rows.Count > key.Count Then
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
					Else
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
					End If
					.Grid.IsInsertable = False ' Disable Inserts when Errors exist...!
					.Grid.IsDirty = .Grid.ErrorData.Rows.Count > key.Count ' Trigger 'IsDirty' response

				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
					.Grid.IsInsertable = True ' Enable Inserts (no Errors exist, so safe to Reset)
					.Grid.IsDirty = False ' Reset 'IsDirty' response

				End If
				' ErrorData is consumed once, so the next refresh shows only database rows unless
				' another save fails.
				.Grid.ErrorData = Nothing

				.Grid.RefreshGrid(data, Nothing)
				.Grid.ControlPermissions.ApplyPermissionType()

			End With
		End Sub

		''' <summary>
		''' Each lookup is read without arguments and bound to its grid column; the first failed
		''' read throws and leaves the later columns unbound.
		''' </summary>
		Private Sub RefreshGridCombos_Grid()
			With _cfg.Fields
				Grid_DATA.SupplierID_CACHEITEM = DataLayer.Supplier_SimpleList.Get()
				If Not Grid_DATA.SupplierID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(Grid_DATA.SupplierID_CACHEITEM)
				.Grid.SetComboData(Fields.Grid_Columns.SupplierID, Grid_DATA.SupplierID_CACHEITEM?.Data)

				Grid_DATA.ProductTypeID_CACHEITEM = DataLayer.ProductType.Get
				If Not Grid_DATA.ProductTypeID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(Grid_DATA.ProductTypeID_CACHEITEM)
				.Grid.SetComboData(Fields.Grid_Columns.ProductTypeID, Grid_DATA.ProductTypeID_CACHEITEM?.Data)

				Grid_DATA.ProductID_CACHEITEM = DataLayer.Product_SimpleList.Get
				If Not Grid_DATA.ProductID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(Grid_DATA.ProductID_CACHEITEM)
				.Grid.SetComboData(Fields.Grid_Columns.ProductID, Grid_DATA.ProductID_CACHEITEM?.Data)

			End With
		End Sub

		Public Sub RefreshMainFilters()
			With _cfg.Fields
				' Setup combo boxes etc.
				WFSV.IsSuppressEvents = True
				' Events stay suppressed while combos are filled and values set, and the Finally
				' restores them even when a lookup read throws.
				Try

				' Default Filter initialiser
				If Not _cfg.IsInitialised Then
					' Filters are cleared only on the first run; later calls keep what the user
					' picked.
					.SupplierIDFilterComboBox.SelectedValue = Nothing
					.ProductTypeIDFilterComboBox.SelectedValue = Nothing
					.ProductIDFilterComboBox.SelectedValue = Nothing
					.DBSearchTextFilterTextBox.Value = Nothing
					.IsActiveFilterCheckBox.IsChecked = False
					.IsProductActiveFilter = False
				End If

				FILTER_PANEL_DATA.SupplierID_CACHEITEM = DataLayer.Supplier_SimpleList.Get(True)
				If Not FILTER_PANEL_DATA.SupplierID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.SupplierID_CACHEITEM)
				.SupplierIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SupplierID_CACHEITEM.Data, Silos.Supplier_SimpleList.Fields.SUPPLIERID, Silos.Supplier_SimpleList.Fields.SUPPLIERNAME)
				' Handle spawn calls...
				If Not _cfg.IsInitialised Then If _cfg.SpawnParameters.HasSpawnCallValue Then .SupplierIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.SupplierID


				FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = DataLayer.ProductType.Get(False, True)
				If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM)
				.ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPEID, ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPENAME)
				' Handle spawn calls...
				If Not _cfg.IsInitialised Then If _cfg.SpawnParameters.HasSpawnCallValue Then .ProductTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProductTypeID


				' The active-only filters default to True only on a first open that is not
				' spawned; a spawned screen keeps the False set above. Example: opened with spawn
				' values, the supplier and product type combos are preselected and both active
				' filters stay False.
				If Not _cfg.IsInitialised Then If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsActiveFilterCheckBox.IsChecked = True
				If Not _cfg.IsInitialised Then If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsProductActiveFilter = True

				' The product list is read for the product type chosen above, so this step must
				' follow it; with no type, the combo is not reinitialised and is only visible, not
				' enabled.
				If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
					FILTER_PANEL_DATA.ProductID_CACHEITEM = DataLayer.Product_SimpleList.Get(True, .ProductTypeIDFilterComboBox.SelectedValue)
					If Not FILTER_PANEL_DATA.ProductID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ProductID_CACHEITEM)
					.ProductIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductID_CACHEITEM.Data, Silos.Product_SimpleList.Fields.PRODUCTID, Silos.Product_SimpleList.Fields.PRODUCTNAME)
					' Handle spawn calls...
					If Not _cfg.IsInitialised Then If _cfg.SpawnParameters.HasSpawnCallValue Then .ProductIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProductID
					.ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
				Else
					.ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
				End If
				' -------------------------------------------------------------

				Finally
				WFSV.IsSuppressEvents = False
				End Try

				' Configure Filter Panel
				If _cfg.DataBinder.Filters_IsValid Then
					' Filters_IsValid returns True in every case, so this branch always enables
					' the button.
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				End If

			End With
		End Sub

		''' <summary>
		''' No filter combination is rejected.
		''' </summary>
		Public Function Filters_IsValid() As Boolean
			With _cfg.Fields
				' Default is always True
			End With
			Return True
		End Function

#Region " INSTRUCTION: Reports"
		' INSTRUCTION: Use CheckRuntimePermission(componentID/formkey) from RalnoRo.WinForms.Helpers.PermissionsHelper
		' INSTRUCTION: CheckTabEnabled - make sure the component key matches the form naming convention (same as RuntimePermission...)
#End Region
#Region " REPORT TAB "

#End Region
		''' <summary>
		''' The report takes the same filter values as the grid query, read at the moment of
		''' binding.
		''' </summary>
		Public Sub ReportTab_BindReport()
			With _cfg.Fields
				Try
					.Report_TabReport = New ZALRONOR.Common.Reports.SupplierPrice.Excel.Report(
					 .SupplierIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedValue, .ProductIDFilterComboBox.SelectedValue, .DBSearchTextFilterTextBox.Value, .IsActiveFilterCheckBox.IsChecked, .IsProductActiveFilter)
				Catch ex As ZALRONOR.Common.Structures.CacheItemException
					' A failed read inside the report constructor leaves no report bound and shows
					' the user message; other exception types reach the caller.
					.Report_TabReport = Nothing
					MessageBoxHelper.ShowOK(ex.UserErrorMessage)
				End Try

			End With
		End Sub

		''' <summary>
		''' Sends the grid's pending deletes and then its changed rows to the data layer one row at
		''' a time, so one failing row does not stop the rest; returns the grid's success verdict.
		''' </summary>
		Public Function Grid_Save() As Boolean
			With _cfg.Fields
				' ------ **************************** SAVE Grid changes ******************************** 
				Try
					If .Grid.IsDirty Then
						' 1. DELETES FIRST:
						' Save deleted  (Make sure this executes even if user deletes then Discards - or base IsDirty on the IsDeleted state).
						.Grid.ResetCounts()  ' Reset counts before beginning Save
						' Deletes run first; a null ISDELETED counts as not deleted, and the row's
						' ID is passed as read, even when null.
						For Each deletedRow As DataRow In (From r As DataRow In .Grid.Data Where r.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault Select r)
							Dim result As ProcResult = DataLayer.SupplierProduct.Delete(deletedRow.Field(Of Integer?)(Silos.SupplierProduct.Fields.SUPPLIERPRODUCTID))
							If Not result.Success Then
								If result.IsNotValidation Then
									' Only non-validation failures are logged; validation failures
									' are just shown on the row.
									MainForm.LogScreenProcResultError(result)
								End If
								' The failed row is flagged in place and a copy is imported into
								' ErrorData, created on the first failure as an empty Clone with
								' the grid table's columns; Refresh_Grid merges these copies back.
								deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
								deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
								If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone()
								.Grid.ErrorData.ImportRow(deletedRow)
								.Grid.ErrorCount += 1
							Else
								.Grid.SuccessCount += 1
							End If
						Next

						' 2. SAVES NEXT:
						' Save Actives (New and Changed)...
						For Each changedRow As DataRow In (From r As DataRow In .Grid.Data Where r.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) IsNot Nothing AndAlso r.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso r.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) IsNot Nothing AndAlso Not r.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) Select r)

							' Only rows with HASCHANGED True and ISDELETED False reach here, since
							' a null in either flag excludes the row, so a row both changed and
							' deleted is handled only by the delete pass. Null ISACTIVE or
							' ISCURRENT is sent as False.
							Dim result As ProcResult = DataLayer.SupplierProduct.Save(
							changedRow.Field(Of Decimal?)(Silos.SupplierProduct.Fields.BATCHPRICE),
							changedRow.Field(Of Integer?)(Silos.SupplierProduct.Fields.BATCHSIZE),
							changedRow.Field(Of Boolean?)(Silos.SupplierProduct.Fields.ISACTIVE).GetValueOrDefault,
							changedRow.Field(Of Boolean?)(Silos.SupplierProduct.Fields.ISCURRENT).GetValueOrDefault,
							changedRow.Field(Of String)(Silos.SupplierProduct.Fields.PRODUCTCODE),
							changedRow.Field(Of Integer?)(Silos.SupplierProduct.Fields.PRODUCTID),
							changedRow.Field(Of Integer?)(Silos.SupplierProduct.Fields.SUPPLIERID),
							changedRow.Field(Of Integer?)(Silos.SupplierProduct.Fields.SUPPLIERPRODUCTID))

							If Not result.Success Then
								If result.IsNotValidation Then
									MainForm.LogScreenProcResultError(result)
								End If
								changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
								changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
								' Failures from both passes share one ErrorData table, so a delete
								' failure and a save failure appear together after refresh.
								If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone()
								.Grid.ErrorData.ImportRow(changedRow)
								.Grid.ErrorCount += 1
							Else
								.Grid.SuccessCount += 1
							End If
						Next

					End If

					' When the grid is not dirty nothing is sent and the counters are not reset
					' before this result is read.
					Return .Grid.IsSuccess
				Finally
				End Try
				' ------ ******************************************************************************* 

			End With
		End Function

	End Class

End Namespace
