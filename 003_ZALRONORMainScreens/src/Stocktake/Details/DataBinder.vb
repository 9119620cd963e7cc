' Loads one stocktake record and its item and totals rows from the data layer into the screen's
' fields and grids, fills the filter combos, builds two Excel report objects and saves edited item
' rows. RefreshControls clears fields on the first pass, calls LoadScreenData to cache the
' stocktake row in SCREENDATA, then copies its values into fields. RefreshMainFilters fills the
' filter combos, and both grid refreshers and both report binders read their selections.
' StocktakeItemGrid_Save copies failed rows into the grid's ErrorData, and the next
' Refresh_StocktakeItemGrid merges them back in and then clears ErrorData. Both populating methods
' set WFSV.IsSuppressEvents while they write controls and reset it in a Finally block.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Reports
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace Stocktake.Details

    ''' Contains data binding code for Stocktake related screens.
    ''' This region controls and displays information from the Stocktake table in the database.
    Public Class DataBinder

        ''' The current configuration
        Private ReadOnly _cfg As Configuration

        ''' Returns true when the underlying table has been modified
        Public Property IsDirty As Boolean = False

        ''' Public constructor
        ''' Configuration layer to use
        Public Sub New(configuration As Configuration)
            ' Every method reads and writes screen state through this configuration's Fields, so
            ' one DataBinder is tied to one screen instance.
            _cfg = configuration
            ' A newly constructed binder reports no pending changes until something sets IsDirty.
            IsDirty = False
        End Sub

        ''' Load the required data from the database
        Private Sub LoadScreenData()

            ' Fills SCREENDATA.CacheItem, which RefreshControls then reads; the cache is refreshed
            ' on each call and never left holding an earlier stocktake's row.
            With _cfg.Fields

                'Check for at least one record.  If found, store it in SCREENDATA cache for this screen.

                If (.StocktakeID.HasValue) Then
                    ' Fetches the stocktake by its ID; the checks below reject a failed call, a
                    ' result that is not exactly one row, and a row whose LOCATIONID is NULL.
                    Dim cacheItem As CacheItem = RENNONOR.DataLayer.StockTake.Get(.StocktakeID)
                    If Not (cacheItem.Success) Then Throw New ScreenDataException(cacheItem)
                    If Not (cacheItem.IsSingleRow) Then Throw New ScreenDataException(cacheItem, True)
                    ' LOCATIONID must be present because RefreshControls copies it into
                    ' .LocationID, which scopes the stock location lists built in
                    ' RefreshMainFilters and RefreshGridCombos_StocktakeItemGrid.
                    If Not (cacheItem.Data.Rows(0).Field(Of Integer?)(ZALRONOR.Common.DAL.Silos.StockTake.Fields.LOCATIONID).HasValue) Then Throw New ScreenDataException("An error occurred filtering results for 'StockLocationIDFilterComboBox': 'LocationID' is NULL", True, Nothing, cacheItem.ParameterText)
                    SCREENDATA.CacheItem = cacheItem
                Else
                    ' With no stocktake ID the cache is cleared, so every read of SCREENDATA in
                    ' RefreshControls is guarded by a StocktakeID check.
                    SCREENDATA.CacheItem = Nothing
                End If

            End With

        End Sub

        ''' Configure screen controls
        Public Sub RefreshControls()

            ' Populates the stocktake header fields from the database and leaves IsDirty False,
            ' because loading values is not a user edit.
            With _cfg.Fields

                ' Suppress events that could be triggered by referencing [Control].[dependent property]
                WFSV.IsSuppressEvents = True
                ' The Finally block turns event suppression off again even when LoadScreenData
                ' throws a ScreenDataException.
                Try

                ' Clear control values before population

                If Not (_cfg.IsInitialised) Then
                    ' Only on the first pass, before the configuration is initialised, are the
                    ' fields reset; later refreshes keep the current values and only overwrite
                    ' those read from the record.
                    .IsUnconfirmed = False
                    .LocationID = Nothing
                    .StocktakeID = Nothing
                    .StocktakeNo = Nothing
                    .StockTakeSubTitle = Nothing
                    ' The stocktake ID is cleared and then taken from the spawn parameters, so the
                    ' screen opens on the stocktake it was spawned for, or on none when that
                    ' parameter is Nothing.
                    .StocktakeID = _cfg.SpawnParameters.StocktakeID
                End If

                ' Populate all data structures

                LoadScreenData()

                ' Returning here still runs the Finally block, but it skips the IsDirty reset
                ' below, which sits outside the Try.
                If (_cfg.IsAbortAndClose) Then
                    Return
                End If

                ' Set control values

                If Not (.StocktakeID Is Nothing) Then
                    ' With a stocktake present, the confirmation state comes from the cached
                    ' single row.
                    .IsUnconfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(ZALRONOR.Common.DAL.Silos.StockTake.Fields.ISUNCONFIRMED, True)
                End If
                If (.StocktakeID Is Nothing) Then
                    ' Without a stocktake, the flag is forced to False only on the first pass;
                    ' after initialisation the existing value is kept.
                    If Not (_cfg.IsInitialised) Then .IsUnconfirmed = False
                End If
                If Not (.StocktakeID Is Nothing) Then
                    .LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.StockTake.Fields.LOCATIONID, True)
                End If
                ' Stocktake number and subtitle are read from the cache only when an ID exists, so
                ' with no stocktake they keep their cleared or previous values.
                If Not (.StocktakeID Is Nothing) Then .StocktakeNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.StockTake.Fields.STOCKTAKENO, True)
                If Not (.StocktakeID Is Nothing) Then .StockTakeSubTitle = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.StockTake.Fields.STOCKTAKESUBTITLE, True)

                Finally
                ' Restore events

                WFSV.IsSuppressEvents = False
                End Try
                ' Reached only when the refresh was not aborted, so populating controls never
                ' counts as a pending change.
                IsDirty = False

            End With

        End Sub

        Public Sub SetControlInitialValues()

        End Sub


#Region "StocktakeItemGrid grid"

        ''' Configure StocktakeItemGrid grid
        Public Sub Refresh_StocktakeItemGrid()

            ' Loads the item rows for the current stocktake and filters, adds the grid's
            ' bookkeeping columns, merges back any rows that failed the last save and applies
            ' permissions.
            With _cfg.Fields

                ' Combo lookups are reloaded even when no stocktake is selected, so the combo
                ' columns have data whenever the grid is shown.
                RefreshGridCombos_StocktakeItemGrid()

                ' Without a stocktake the grid gets no data and is disabled in the Else branch
                ' below.
                If (.StocktakeID IsNot Nothing) Then

                    RefreshGridCombos_StocktakeItemGrid()
                    ' The row query uses the filter panel selections, so the values
                    ' RefreshMainFilters sets decide which items appear.
                    StocktakeItemGrid_DATA.CacheItem = RENNONOR.DataLayer.StocktakeItem.Get(.CountByUIDFilterComboBox.SelectedValue, .IsNotAsPlannedFilterCheckBox.IsChecked, .IsNotEmptyLocationFilterCheckBox.IsChecked, .ProductIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedValue, .StockLocationIDFilterComboBox.SelectedValue, .StocktakeID)
                    If Not (StocktakeItemGrid_DATA.CacheItem.Success) Then Throw New ScreenDataException(StocktakeItemGrid_DATA.CacheItem)
                    .StocktakeItemGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Modal

                    ' The bookkeeping columns below are added to the table taken from the cache
                    ' item's Data.
                    Dim gridData As Data.DataTable = StocktakeItemGrid_DATA.CacheItem.Data

                    ' Adds five status columns used by the grid and by StocktakeItemGrid_Save,
                    ' with these defaults: IsValid True, IsDeleted False, HasChanged False,
                    ' ErrorFlag False and ErrorText empty; every loaded row gets these defaults,
                    ' so freshly loaded rows count as unchanged and are not saved.
                    With gridData.Columns
                        Dim col As Data.DataColumn = Nothing
                        col = New Data.DataColumn(Fields.StocktakeItemGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean))
                        col.DefaultValue = True
                        .Add(col)
                        col = New Data.DataColumn(Fields.StocktakeItemGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean))
                        col.DefaultValue = False
                        .Add(col)
                        col = New Data.DataColumn(Fields.StocktakeItemGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean))
                        col.DefaultValue = False
                        .Add(col)
                        col = New Data.DataColumn(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean))
                        col.DefaultValue = False
                        .Add(col)
                        col = New Data.DataColumn(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String))
                        col.DefaultValue = ""
                        .Add(col)
                    End With

                    ' ErrorData holds copies of the rows that StocktakeItemGrid_Save could not
                    ' save, with their edited values and error text; they replace or join the
                    ' freshly loaded rows so the user sees the failures.
                    If (.StocktakeItemGrid.ErrorData IsNot Nothing) Then

                        Dim missingErrorMessages As New List(Of String)()
                        For Each errorRow As Data.DataRow In .StocktakeItemGrid.ErrorData.Rows
                            ' Error rows are matched to loaded rows by StocktakeItemID; a row with
                            ' no ID is an unsaved new row.
                            Dim errorRowStocktakeItemID As Integer? = errorRow.Field(Of Integer?)(Fields.StocktakeItemGrid_Columns.StocktakeItemID.ColumnName)
                            If (errorRowStocktakeItemID IsNot Nothing) Then
                                ' A nullable comparison gives Nothing when either ID is null, and
                                ' Where treats that as no match, so loaded rows with a null ID
                                ' never match.
                                Dim matchedRows = From row As Data.DataRow In gridData.Rows Where row.Field(Of Integer?)(Fields.StocktakeItemGrid_Columns.StocktakeItemID.ColumnName) = errorRowStocktakeItemID Select row
                                If Not (matchedRows.Any()) Then
                                    ' Each error row with no loaded counterpart is listed as, for
                                    ' example, "StocktakeItemID: 42", then a new line and its
                                    ' error text.
                                    missingErrorMessages.Add(String.Format("{0}: {1}{2}", Fields.StocktakeItemGrid_Columns.StocktakeItemID.ColumnName, errorRowStocktakeItemID, String.Format("{0}{1}", vbNewLine, errorRow.Field(Of String)(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName))))
                                Else
                                    Dim destinationRow As Data.DataRow = matchedRows(0)
                                    ' The whole matched row is overwritten by position from the
                                    ' error row, restoring the user's edits along with ErrorFlag
                                    ' and ErrorText; this relies on ErrorData having the same
                                    ' column order, which cloning the grid data in
                                    ' StocktakeItemGrid_Save provides.
                                    gridData.Rows(gridData.Rows.IndexOf(destinationRow)).ItemArray = errorRow.ItemArray
                                End If
                            Else
                                Dim destinationRow As Data.DataRow = gridData.NewRow()
                                destinationRow.ItemArray = errorRow.ItemArray
                                ' New rows that failed to save are inserted at the top of the grid
                                ' rather than appended.
                                gridData.Rows.InsertAt(destinationRow, 0)
                            End If
                        Next

                        If (missingErrorMessages.Count > 0) Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, missingErrorMessages.ToArray())))
                        ' The error button is enabled only if at least one error row was placed on
                        ' the grid: 3 error rows with 1 missing gives 3 > 1, so enabled; 2 error
                        ' rows with both missing gives 2 > 2, so disabled.
                        If (.StocktakeItemGrid.ErrorData.Rows.Count > missingErrorMessages.Count) Then Fields.StocktakeItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Else Fields.StocktakeItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                        ' Inserting is turned off while failed rows are shown.
                        .StocktakeItemGrid.IsInsertable = False
                        ' The grid stays dirty while any placed error row remains, so those rows
                        ' can be saved again.
                        .StocktakeItemGrid.IsDirty = .StocktakeItemGrid.ErrorData.Rows.Count > missingErrorMessages.Count

                    Else

                        Fields.StocktakeItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                        .StocktakeItemGrid.IsInsertable = True
                        .StocktakeItemGrid.IsDirty = False

                    End If

                    ' ErrorData is cleared once merged, so a later refresh does not merge the same
                    ' errors again.
                    .StocktakeItemGrid.ErrorData = Nothing
                    .StocktakeItemGrid.RefreshGrid(gridData, Nothing)
                    .StocktakeItemGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Modal

                Else

                    ' Without a stocktake the grid is disabled instead of loaded.
                    .StocktakeItemGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

                End If

                ' Applies the permission types set above to the grid control; it runs in both
                ' branches.
                .StocktakeItemGrid.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        ''' Refresh the combo fields of the StocktakeItemGrid grid.
        Private Sub RefreshGridCombos_StocktakeItemGrid()

            ' Loads the lookup lists behind the grid's combo columns; any failed lookup throws a
            ' ScreenDataException before the grid is given data.
            With _cfg.Fields

                ' The stock location list is reloaded only when the stocktake has a location;
                ' otherwise the previous cache item is passed, and the null-conditional yields
                ' Nothing if none was ever loaded.
                If Not (.LocationID Is Nothing) Then
                    StocktakeItemGrid_DATA.StockLocationID_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(False, .LocationID)
                    If Not (StocktakeItemGrid_DATA.StockLocationID_CACHEITEM.Success) Then Throw New ScreenDataException(StocktakeItemGrid_DATA.StockLocationID_CACHEITEM)
                End If
                .StocktakeItemGrid.SetComboData(Fields.StocktakeItemGrid_Columns.StockLocationID, StocktakeItemGrid_DATA.StockLocationID_CACHEITEM?.Data)

                ' Product type, product and product option lists are reloaded on every call with
                ' fixed arguments.
                StocktakeItemGrid_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType.Get(False)
                If Not (StocktakeItemGrid_DATA.ProductTypeID_CACHEITEM.Success) Then Throw New ScreenDataException(StocktakeItemGrid_DATA.ProductTypeID_CACHEITEM)
                .StocktakeItemGrid.SetComboData(Fields.StocktakeItemGrid_Columns.ProductTypeID, StocktakeItemGrid_DATA.ProductTypeID_CACHEITEM?.Data)

                StocktakeItemGrid_DATA.ProductID_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(False, Nothing)
                If Not (StocktakeItemGrid_DATA.ProductID_CACHEITEM.Success) Then Throw New ScreenDataException(StocktakeItemGrid_DATA.ProductID_CACHEITEM)
                .StocktakeItemGrid.SetComboData(Fields.StocktakeItemGrid_Columns.ProductID, StocktakeItemGrid_DATA.ProductID_CACHEITEM?.Data)

                StocktakeItemGrid_DATA.ProductOptionID_CACHEITEM = RENNONOR.DataLayer.ProductOption.Get(False, Nothing, Nothing, Nothing)
                If Not (StocktakeItemGrid_DATA.ProductOptionID_CACHEITEM.Success) Then Throw New ScreenDataException(StocktakeItemGrid_DATA.ProductOptionID_CACHEITEM)
                .StocktakeItemGrid.SetComboData(Fields.StocktakeItemGrid_Columns.ProductOptionID, StocktakeItemGrid_DATA.ProductOptionID_CACHEITEM?.Data)

            End With

        End Sub

#End Region


#Region "StocktakeItem_Totals grid"

        ''' Configure StocktakeItem_TotalsGrid grid
        Public Sub Refresh_StocktakeItem_TotalsGrid()

            ' Works like Refresh_StocktakeItemGrid for the totals grid, but never changes insert
            ' permission and queries without the location and counted-by filters.
            With _cfg.Fields

                If (.StocktakeID IsNot Nothing) Then

                    ' The totals query takes only the not-as-planned, not-empty-location, product,
                    ' product type and stocktake values.
                    StocktakeItem_TotalsGrid_DATA.CacheItem = RENNONOR.DataLayer.StocktakeItem_Totals.Get(.IsNotAsPlannedFilterCheckBox.IsChecked, .IsNotEmptyLocationFilterCheckBox.IsChecked, .ProductIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedValue, .StocktakeID)
                    If Not (StocktakeItem_TotalsGrid_DATA.CacheItem.Success) Then Throw New ScreenDataException(StocktakeItem_TotalsGrid_DATA.CacheItem)
                    .StocktakeItem_TotalsGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Modal

                    Dim gridData As Data.DataTable = StocktakeItem_TotalsGrid_DATA.CacheItem.Data

                    ' Adds the same five status columns with the same defaults as the item grid,
                    ' so error merging and the grid's flags work the same way.
                    With gridData.Columns
                        Dim col As Data.DataColumn = Nothing
                        col = New Data.DataColumn(Fields.StocktakeItem_TotalsGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean))
                        col.DefaultValue = True
                        .Add(col)
                        col = New Data.DataColumn(Fields.StocktakeItem_TotalsGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean))
                        col.DefaultValue = False
                        .Add(col)
                        col = New Data.DataColumn(Fields.StocktakeItem_TotalsGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean))
                        col.DefaultValue = False
                        .Add(col)
                        col = New Data.DataColumn(Fields.StocktakeItem_TotalsGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean))
                        col.DefaultValue = False
                        .Add(col)
                        col = New Data.DataColumn(Fields.StocktakeItem_TotalsGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String))
                        col.DefaultValue = ""
                        .Add(col)
                    End With

                    If (.StocktakeItem_TotalsGrid.ErrorData IsNot Nothing) Then

                        Dim missingErrorMessages As New List(Of String)()
                        For Each errorRow As Data.DataRow In .StocktakeItem_TotalsGrid.ErrorData.Rows
                            ' Error rows are matched to totals rows by StocktakeID, and the first
                            ' loaded row with an equal StocktakeID takes the error row's values.
                            Dim errorRowStocktakeID As Integer? = errorRow.Field(Of Integer?)(Fields.StocktakeItem_TotalsGrid_Columns.StocktakeID.ColumnName)
                            If (errorRowStocktakeID IsNot Nothing) Then
                                Dim matchedRows = From row As Data.DataRow In gridData.Rows Where row.Field(Of Integer?)(Fields.StocktakeItem_TotalsGrid_Columns.StocktakeID.ColumnName) = errorRowStocktakeID Select row
                                If Not (matchedRows.Any()) Then
                                    missingErrorMessages.Add(String.Format("{0}: {1}{2}", Fields.StocktakeItem_TotalsGrid_Columns.StocktakeID.ColumnName, errorRowStocktakeID, String.Format("{0}{1}", vbNewLine, errorRow.Field(Of String)(Fields.StocktakeItem_TotalsGrid_Columns.COLUMN_ERRORTEXT.ColumnName))))
                                Else
                                    Dim destinationRow As Data.DataRow = matchedRows(0)
                                    gridData.Rows(gridData.Rows.IndexOf(destinationRow)).ItemArray = errorRow.ItemArray
                                End If
                            Else
                                Dim destinationRow As Data.DataRow = gridData.NewRow()
                                destinationRow.ItemArray = errorRow.ItemArray
                                gridData.Rows.InsertAt(destinationRow, 0)
                            End If
                        Next

                        ' Unplaced error rows are reported in one message box, one entry per row.
                        If (missingErrorMessages.Count > 0) Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, missingErrorMessages.ToArray())))
                        ' As in the item grid, the error button is enabled only when more error
                        ' rows exist than could not be placed.
                        If (.StocktakeItem_TotalsGrid.ErrorData.Rows.Count > missingErrorMessages.Count) Then Fields.StocktakeItem_TotalsGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Else Fields.StocktakeItem_TotalsGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                        .StocktakeItem_TotalsGrid.IsDirty = .StocktakeItem_TotalsGrid.ErrorData.Rows.Count > missingErrorMessages.Count

                    Else

                        Fields.StocktakeItem_TotalsGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                        .StocktakeItem_TotalsGrid.IsDirty = False

                    End If

                    ' Cleared after merging so the errors are shown once.
                    .StocktakeItem_TotalsGrid.ErrorData = Nothing
                    .StocktakeItem_TotalsGrid.RefreshGrid(gridData, Nothing)
                    .StocktakeItem_TotalsGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Modal

                Else

                    ' Without a stocktake the totals grid is disabled and given no data.
                    .StocktakeItem_TotalsGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

                End If

                .StocktakeItem_TotalsGrid.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

#End Region


#Region "Filters"

        ''' Configure main filters
        Public Sub RefreshMainFilters()

            ' Fills the filter combos, applies spawn-time selections on the first pass, and then
            ' sets the filter button from Filters_IsValid.
            With _cfg.Fields

                ' Suppress events that could be triggered by referencing [Control].[dependent property]
                WFSV.IsSuppressEvents = True
                Try

                ' Clear control values before population

                If Not (_cfg.IsInitialised) Then
                    ' On the first pass every filter is cleared before spawn parameters may set
                    ' some of them below.
                    .StockLocationIDFilterComboBox.SelectedValue = Nothing
                    .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                    .ProductIDFilterComboBox.SelectedValue = Nothing
                    .CountByUIDFilterComboBox.SelectedValue = Nothing
                    .IsNotEmptyLocationFilterCheckBox.IsChecked = False
                    .IsNotAsPlannedFilterCheckBox.IsChecked = False
                End If

                ' Populate control data

                FILTER_PANEL_DATA.StockLocationID_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(False, .LocationID)
                If Not (FILTER_PANEL_DATA.StockLocationID_CACHEITEM.Success) Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockLocationID_CACHEITEM)
                .StockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockLocationID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, ZALRONOR.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)

                FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType.Get(False, False)
                If Not (FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success) Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM)
                .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPEID, ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPENAME)
                ' On the first pass a spawn call may preselect the product type; this runs before
                ' the product list is built so that list follows the spawned type.
                If Not (_cfg.IsInitialised) Then If (_cfg.SpawnParameters.HasSpawnCallValue) Then .ProductTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProductTypeID

                ' The counted-by combo lists users by ID, showing their display names.
                FILTER_PANEL_DATA.CountByUID_CACHEITEM = RENNONOR.DataLayer.DBUser_List.Get(Nothing, False, True, Nothing, False, False)
                If Not (FILTER_PANEL_DATA.CountByUID_CACHEITEM.Success) Then Throw New ScreenDataException(FILTER_PANEL_DATA.CountByUID_CACHEITEM)
                .CountByUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CountByUID_CACHEITEM.Data, DBUser_List.Fields.DBUSERID, DBUser_List.Fields.DISPLAYNAME)
                If Not (_cfg.IsInitialised) Then If Not (_cfg.SpawnParameters.HasSpawnCallValue) Then .IsNotEmptyLocationFilterCheckBox.IsChecked = False
                If Not (_cfg.IsInitialised) Then If Not (_cfg.SpawnParameters.HasSpawnCallValue) Then .IsNotAsPlannedFilterCheckBox.IsChecked = False

                ' The product combo depends on the product type: its list is loaded only for a
                ' selected type and then gets a Modal dependency permission; with no type it is
                ' set to Enabled and keeps whatever list it had.
                If (.ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing) Then
                    FILTER_PANEL_DATA.ProductID_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(True, .ProductTypeIDFilterComboBox.SelectedValue)
                    If Not (FILTER_PANEL_DATA.ProductID_CACHEITEM.Success) Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductID_CACHEITEM)
                    .ProductIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductID_CACHEITEM.Data, Product_SimpleList.Fields.PRODUCTID, Product_SimpleList.Fields.PRODUCTNAME)
                    ' A spawned product is applied only on the first pass and only after the
                    ' product list for the spawned type is loaded.
                    If Not (_cfg.IsInitialised) Then If (_cfg.SpawnParameters.HasSpawnCallValue) Then .ProductIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProductID
                    .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Modal
                Else
                    .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                End If

                Finally
                ' Restore events

                WFSV.IsSuppressEvents = False
                End Try

                ' Update modal control permissions

                If (_cfg.DataBinder.Filters_IsValid()) Then
                    ' Runs after events are turned back on, outside the Try.
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Modal
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

            End With

        End Sub

        ''' Determine whether all main filters specify an acceptable search parameter
        Public Function Filters_IsValid() As Boolean

            With _cfg.Fields
                ' Filters_IsValid returns True for every filter combination, so the filter button
                ' always gets the Modal permission.
                Return True
            End With

        End Function

#End Region

        ''' Get the sub title for the screen.
        ''' String - The sub title of the screen.
        Public Function GetScreenSubTitle() As String

            ' The subtitle is the value RefreshControls read from the stocktake record; it is
            ' Nothing when the screen has no stocktake.
            Return _cfg.Fields.StockTakeSubTitle

        End Function

#Region "Report tabs"

        ''' Configure ItemReportTab report
        Public Sub ItemReportTab_BindReport()

            ' Builds the item report from the same filter values the item grid uses.
            With _cfg.Fields

                Try
                    .ItemReport_TabReport = New StockTakeItems.Excel.Report(.StockLocationIDFilterComboBox.SelectedValue, .StocktakeID, .ProductTypeIDFilterComboBox.SelectedValue, .ProductIDFilterComboBox.SelectedValue, .CountByUIDFilterComboBox.SelectedValue, .IsNotEmptyLocationFilterCheckBox.IsChecked, .IsNotAsPlannedFilterCheckBox.IsChecked)
                Catch ex As CacheItemException
                    ' A CacheItemException leaves no item report and shows its user message; any
                    ' other exception propagates to the caller.
                    .ItemReport_TabReport = Nothing
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                End Try

            End With

        End Sub

        ''' Configure TotalsReportTab report
        Public Sub TotalsReportTab_BindReport()

            With _cfg.Fields

                Try
                    ' The totals report uses the same five filter values as the totals grid query,
                    ' without location or counted-by.
                    .TotalsReport_TabReport = New StockTakeTotal.Excel.Report(.StocktakeID, .ProductTypeIDFilterComboBox.SelectedValue, .ProductIDFilterComboBox.SelectedValue, .IsNotEmptyLocationFilterCheckBox.IsChecked, .IsNotAsPlannedFilterCheckBox.IsChecked)
                Catch ex As CacheItemException
                    .TotalsReport_TabReport = Nothing
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                End Try

            End With

        End Sub

#End Region


#Region "Saving"

        ''' Save StocktakeItemGrid grid changes
        Public Function StocktakeItemGrid_Save() As Boolean

            ' Saves each changed, non-deleted item row one by one, and copies failures into
            ' ErrorData for the next Refresh_StocktakeItemGrid to display.
            With _cfg.Fields
                ' A grid that is not dirty skips all save calls but still returns the grid's
                ' IsSuccess.
                If (.StocktakeItemGrid.IsDirty) Then
                    ' Counts are reset so SuccessCount and ErrorCount describe only this save.
                    .StocktakeItemGrid.ResetCounts()
                    ' A row is saved when HasChanged is True and IsDeleted is not True; a null in
                    ' either flag makes the nullable condition Nothing, which skips the row, and
                    ' deleted rows are never sent to Save here.
                    For Each row As Data.DataRow In From changedRow As Data.DataRow In .StocktakeItemGrid.Data Where changedRow.Field(Of Boolean?)(Fields.StocktakeItemGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True And changedRow.Field(Of Boolean?)(Fields.StocktakeItemGrid_Columns.COLUMN_ISDELETED.ColumnName) <> True Select changedRow
                        ' Each row is saved by its own call, so within one save some rows can
                        ' succeed while others fail.
                        Dim result As ProcResult = RENNONOR.DataLayer.StocktakeItem.Save(row.Field(Of Decimal?)(StocktakeItem.Fields.ACTUALITEMQTY), row.Field(Of Integer?)(StocktakeItem.Fields.PRODUCTID), row.Field(Of Integer?)(StocktakeItem.Fields.PRODUCTOPTIONID), row.Field(Of Integer?)(StocktakeItem.Fields.STOCKLOCATIONID), row.Field(Of Integer?)(StocktakeItem.Fields.STOCKTAKEID), row.Field(Of Integer?)(StocktakeItem.Fields.STOCKTAKEITEMID))
                        If Not (result.Success) Then
                            ' Only failures that are not validation failures are logged;
                            ' validation messages go only to the row.
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            row.SetField(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                            row.SetField(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' ErrorData is created on the first failure by cloning the grid data's
                            ' structure, so imported rows keep the column order that the refresh
                            ' merge copies by position.
                            If .StocktakeItemGrid.ErrorData Is Nothing Then .StocktakeItemGrid.ErrorData = .StocktakeItemGrid.Data.Clone()
                            .StocktakeItemGrid.ErrorData.ImportRow(row)
                            .StocktakeItemGrid.ErrorCount += 1
                        Else
                            .StocktakeItemGrid.SuccessCount += 1
                        End If
                    Next

                End If
                ' The result is whatever the grid reports through IsSuccess after the counts set
                ' above.
                Return .StocktakeItemGrid.IsSuccess
            End With

        End Function

#End Region

    End Class

End Namespace
