' Loads the stock-required list screen and keeps its filters, grid and report in step with each
' other. Refresh_Grid fetches parent and child data for the current filter values and adds
' client-side status columns. It then merges back rows from an earlier failed save and hands both
' tables to the grid. RefreshMainFilters fills the filter combo boxes with events suppressed, sets
' defaults on first load, and unlocks each dependent combo only when its parent filter has a
' value. ReportTab_BindReport builds a report from the same filter values. Query results are kept
' in Grid_DATA and FILTER_PANEL_DATA.
Imports RalnoRo.WinForms.Enumerators
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.References
Imports RalnoRo.WinForms.Helpers

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Enumerators
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Messages
Imports ZALRONOR.Common.Reports
Imports ZALRONOR.Common.Reports.StockTarget.Excel
Imports ZALRONOR.Common.Structures

Namespace StockRequired.List
    ''' <summary>
    ''' Binds data to the screen's controls, which it reaches only through the shared configuration
    ''' passed to the constructor.
    ''' </summary>
    Public Class DataBinder

        ''' <summary>
        ''' Gives access to the screen's controls (Fields), its initialisation state, its spawn
        ''' parameters and this binder itself.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False
        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' The checkbox filters are read with IsChecked.Value, so they must hold a value before
        ''' this runs; RefreshMainFilters sets both on first load.
        ''' </summary>
        Public Sub Refresh_Grid()
            With _cfg.Fields

                ' The parent query also takes the purchase-request flag, but the child query below
                ' does not. A failed load throws before the grid is touched, so the grid keeps its
                ' previous contents.
                Grid_DATA.CacheItem = RENNONOR.DataLayer.Movement_CurrentStockReq.Get(.ClientIDFilterComboBox.SelectedValue, .IsConsumableFilterCheckBox.IsChecked.Value, .IsPurchaseReqFilterCheckBox.IsChecked.Value, .JobIDFilterComboBox.SelectedValue, .ProductIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedValue, .SupplierIDFilterComboBox.SelectedValue)
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False)
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
                Dim grid_data_dt = Grid_DATA.CacheItem.Data

                Grid_DATA.ChildCacheItem = RENNONOR.DataLayer.JobProduct_StockRequiredList.Get(.ClientIDFilterComboBox.SelectedValue, .IsConsumableFilterCheckBox.IsChecked.Value, .JobIDFilterComboBox.SelectedValue, .ProductIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedValue, .SupplierIDFilterComboBox.SelectedValue)
                If Not Grid_DATA.ChildCacheItem.Success Then Throw New ScreenDataException(Grid_DATA.ChildCacheItem, False)
                Dim child_data_dt = Grid_DATA.ChildCacheItem.Data

                ' These columns exist only on the client. Their defaults mark every fetched row as
                ' valid, not deleted, unchanged and error-free. Failed rows are copied in by
                ' ItemArray, which is positional, so these columns must be added before the merge
                ' below and in the same order as in the table that produced ErrorData.
                With grid_data_dt.Columns
                    .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                End With

                ' ErrorData holds rows that failed an earlier save. They are merged into the fresh
                ' data so the user can still see and correct them.
                If .Grid.ErrorData IsNot Nothing Then
                    Dim failed_GridLines As New List(Of String)
                    For Each failed_GridRow As DataRow In .Grid.ErrorData.Rows
                        Dim product_id As Integer? = failed_GridRow.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName)
                        If product_id IsNot Nothing Then
                            ' Failed rows are matched to fresh rows by ProductID only.
                            Dim grid_row = (From row As DataRow In grid_data_dt.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName) = product_id Select row)
                            If Not grid_row.Any Then
                                ' The product is no longer in the fresh data, so there is no row
                                ' to show the error on. A text line is collected for the message
                                ' shown after the loop.
                                failed_GridLines.Add($"{Fields.Grid_Columns.ProductID.ColumnName}: {product_id}{vbNewLine & failed_GridRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)}")
                            Else
                                ' Overwrites every value of the fresh row with the failed row's
                                ' values, so the user's pending edits and error text replace what
                                ' the database returned.
                                grid_data_dt.Rows(grid_data_dt.Rows.IndexOf(grid_row(0))).ItemArray = failed_GridRow.ItemArray
                            End If
                        Else
                            ' A failed row without a ProductID is treated as a new, unsaved row
                            ' and is put at the top of the grid.
                            Dim newRow As DataRow = grid_data_dt.NewRow
                            newRow.ItemArray = failed_GridRow.ItemArray
                            grid_data_dt.Rows.InsertAt(newRow, 0)
                        End If
                    Next
                    If failed_GridLines.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, failed_GridLines.ToArray)}", False)
                    ' Example: three error rows with one unmatched gives 3 > 1, so the error
                    ' button column becomes ReadOnly. If all three were unmatched it would be
                    ' Disabled. Rows with no ProductID count as shown because they were always
                    ' inserted.
                    If .Grid.ErrorData.Rows.Count > failed_GridLines.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    End If
                    ' The grid still holds unsaved edits from the failed save, so it stays dirty.
                    .Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    .Grid.IsDirty = False
                End If

                ' Cleared so errors are merged only once and the next refresh starts from database
                ' data alone.
                .Grid.ErrorData = Nothing
                .Grid.RefreshGrid(grid_data_dt, child_data_dt)

            End With
            ' Permissions are applied after RefreshGrid, so the Enabled type set above takes
            ' effect on the reloaded grid.
            _cfg.Fields.Grid.ControlPermissions.ApplyPermissionType()
        End Sub
        Public Sub RefreshMainFilters()
            With _cfg.Fields

                ' Setting SelectedValue and calling Initialize would otherwise fire change
                ' handlers partway through the rebuild. The Finally block turns suppression off
                ' again even when a load throws.
                WFSV.IsSuppressEvents = True
                Try
                ' On first load every filter is cleared before the lists are fetched.
                If Not _cfg.IsInitialised Then
                    .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                    .ProductIDFilterComboBox.SelectedValue = Nothing
                    .SupplierIDFilterComboBox.SelectedValue = Nothing
                    .ClientIDFilterComboBox.SelectedValue = Nothing
                    .JobIDFilterComboBox.SelectedValue = Nothing
                    .IsConsumableFilterCheckBox.IsChecked = False
                    .IsPurchaseReqFilterCheckBox.IsChecked = False
                End If

                ' Product type, supplier and client lists are always reloaded. The product and job
                ' lists below depend on what is selected here.
                FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType.Get(False, True)
                If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM, False)
                .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPEID, ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPENAME)

                FILTER_PANEL_DATA.SupplierID_CACHEITEM = RENNONOR.DataLayer.Supplier_SimpleList.Get(True)
                If Not FILTER_PANEL_DATA.SupplierID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.SupplierID_CACHEITEM, False)
                .SupplierIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SupplierID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.Supplier_SimpleList.Fields.SUPPLIERID, ZALRONOR.Common.DAL.Silos.Supplier_SimpleList.Fields.SUPPLIERNAME)

                FILTER_PANEL_DATA.ClientID_CACHEITEM = RENNONOR.DataLayer.Client_SimpleList.Get(False)
                If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM, False)
                .ClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID, ZALRONOR.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)

                ' On first load without spawn values, the consumable filter defaults to unticked.
                ' A screen spawned with values keeps whatever the caller set.
                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        .IsConsumableFilterCheckBox.IsChecked = False
                    End If
                End If

                ' Same rule as above: on a normal first load the purchase-request filter starts
                ' ticked.
                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        .IsPurchaseReqFilterCheckBox.IsChecked = True
                    End If
                End If

                ' The product list is narrowed by the chosen product type. With no type chosen,
                ' the product combo is ReadOnly and its list is not reloaded.
                If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.ProductID_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(False, .ProductTypeIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.ProductID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductID_CACHEITEM, False)
                    .ProductIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTID, ZALRONOR.Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTNAMEANDCODE)
                    .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                Else
                    .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If

                ' Jobs are listed per client, so the job combo is usable only once a client is
                ' chosen.
                If .ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.JobID_CACHEITEM = RENNONOR.DataLayer.Job_SimpleList.Get(.ClientIDFilterComboBox.SelectedValue, False)
                    If Not FILTER_PANEL_DATA.JobID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.JobID_CACHEITEM, False)
                    .JobIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.Job_SimpleList.Fields.JOBID, ZALRONOR.Common.DAL.Silos.Job_SimpleList.Fields.JOBFULLNAME)
                    .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                Else
                    .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If
                Finally
                WFSV.IsSuppressEvents = False
                End Try

                ' Runs after suppression ends; the filter button's modal permission follows
                ' Filters_IsValid.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

            End With
        End Sub
        ''' <summary>
        ''' Returns True whatever the controls hold, so the filter button is always enabled.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            With _cfg.Fields

                Return True

            End With

        End Function
        ''' <summary>
        ''' Builds the report from the same filter values as the grid, though in its own parameter
        ''' order.
        ''' </summary>
        Public Sub ReportTab_BindReport()
            With _cfg.Fields
                Try
                    .Report_TabReport = New Report(.ProductTypeIDFilterComboBox.SelectedValue, .ProductIDFilterComboBox.SelectedValue, .SupplierIDFilterComboBox.SelectedValue, .ClientIDFilterComboBox.SelectedValue, .JobIDFilterComboBox.SelectedValue, .IsConsumableFilterCheckBox.IsChecked.Value, .IsPurchaseReqFilterCheckBox.IsChecked.Value)
                Catch cacheitemex As CacheItemException
                    ' A CacheItemException leaves no report bound and is reported to the user
                    ' rather than rethrown. Other exceptions pass through.
                    .Report_TabReport = Nothing
                    MessageBoxHelper.ShowOK(cacheitemex.UserErrorMessage, False)
                End Try
            End With
        End Sub

    End Class
End Namespace
