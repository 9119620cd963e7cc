' Binds the production list detail screen held in _cfg.Fields to data-layer results and saves its
' item grid. RefreshControls clears the fields on first use, loads the production list record
' through LoadScreenData and copies its values into the fields. RefreshMainFilters fills the
' product type filter, and Refresh_ProductionListItemGrid loads the item rows using those filter
' values, adds bookkeeping columns and merges back rows from the grid's ErrorData.
' ProductionListItemGrid_Save reads those columns to delete or save rows and copies failed rows
' into ErrorData so the next grid refresh shows them again. ReportTab_BindReport builds a PDF
' report from the same filter values and ID.
Imports ZALRONOR.Common.Extensions
Imports System.Data
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Extensions.ProcResult
Imports ZALRONOR.Common.Globalization
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports ZALRONOR.Common.Reports.ProductionListItem
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace ProductionList.Details
    ''' <summary>
    ''' Keeps no screen data of its own apart from IsDirty; fields, spawn parameters and the
    ''' IsInitialised and IsAbortAndClose flags are all reached through _cfg.
    ''' </summary>
    Public Class DataBinder
        Private ReadOnly _cfg As Configuration


        ''' <summary>
        ''' It starts as False in the constructor and is set back to False when RefreshControls
        ''' finishes; nothing in this class sets it to True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#Region " Constructors "
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

#End Region
#Region " Data Loading "
        ''' <summary>
        ''' With a ProductionListID, it fetches that record and stores it in SCREENDATA.CacheItem.
        ''' Without one, the cache item is cleared, and RefreshControls then reads no values from
        ''' it.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .ProductionListID.HasValue Then
                    'check for bad ProductionListID values
                    Dim cacheItem As CacheItem = RENNONOR.DataLayer.ProductionList.Get(.ProductionListID)
                    ' A failed fetch throws before SCREENDATA is touched, so the previous cache
                    ' item stays in place.
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
                    ' Zero rows and several rows both throw here, which guarantees the
                    ' GetSingleValue calls in RefreshControls read from exactly one row.
                    If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub
#End Region
#Region " Controls "
        ''' <summary>
        ''' Before initialisation, every field is cleared and the ID is taken from the spawn
        ''' parameters; on later calls the current ID is kept, so a refresh reloads the same record.
        ''' Field values are then copied from the loaded record while WFSV.IsSuppressEvents is True,
        ''' and the Finally clears the flag even when LoadScreenData throws.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields
                WFSV.IsSuppressEvents = True
                Try
                If Not _cfg.IsInitialised Then
                    'setup control defaults
                    .ClientID = Nothing
                    .IsUnconfirmed = False
                    .JobID = Nothing
                    .ProductionListFullName = Nothing
                    .ProductionListID = Nothing
                    .ProductionListNo = Nothing
                    ' When the spawn parameters carry no ID, no record is loaded and the fields
                    ' keep the values cleared above.
                    .ProductionListID = _cfg.SpawnParameters.ProductionListID
                End If
                LoadScreenData()
                ' Returning here still runs the Finally, so events are re-enabled, but IsDirty is
                ' not reset.
                If _cfg.IsAbortAndClose Then
                    Return
                End If
                'set control values
                If .ProductionListID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ProductionList.Fields.ClientID)
                If .ProductionListID IsNot Nothing Then .IsUnconfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ProductionList.Fields.IsUnconfirmed)
                ' With no record, IsUnconfirmed is forced to False only on the first run, so a
                ' later refresh keeps whatever value it has.
                If .ProductionListID Is Nothing Then
                    If Not _cfg.IsInitialised Then
                        .IsUnconfirmed = False
                    End If
                End If
                If .ProductionListID IsNot Nothing Then .JobID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ProductionList.Fields.JobID)
                If .ProductionListID IsNot Nothing Then .ProductionListFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ProductionList.Fields.ProductionListFullName)
                If .ProductionListID IsNot Nothing Then .ProductionListNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ProductionList.Fields.ProductionListNo)
                Finally
                WFSV.IsSuppressEvents = False
                End Try
                ' Resetting after the values are assigned means the loaded state counts as
                ' unchanged.
                IsDirty = False
            End With
        End Sub

        ''' <summary>
        ''' Has an empty body, so calling it changes nothing.
        ''' </summary>
        Public Sub SetControlInitialValues()
        End Sub
#End Region
#Region " Grids "

#Region " MAIN GRID "


#Region " PRODUCTIONLISTITEM GRID "

        ''' <summary>
        ''' Combos are always refreshed, but rows are loaded only when a ProductionListID is set;
        ''' otherwise the grid is restricted. In both cases ApplyPermissionType runs at the end so
        ''' the chosen permission takes effect.
        ''' </summary>
        Public Sub Refresh_ProductionListItemGrid()
            With _cfg.Fields
                RefreshGridCombos_ProductionListItemGrid()
                If .ProductionListID IsNot Nothing Then
                    'fill grid data/combos/etc
                    RefreshGridCombos_ProductionListItemGrid()
                    ' Rows are filtered by the search text, the production list ID and the
                    ' selected product type, the same values ReportTab_BindReport passes to the
                    ' report.
                    ProductionListItemGrid_DATA.CacheItem = RENNONOR.DataLayer.ProductionListItem.Get(
                                        CType(.DBSearchTextFilterTextBox.Value, String),
                                        Nothing,
                                        .ProductionListID,
                                        .ProductTypeIDFilterComboBox.SelectedValue)

                    ' A failed load throws before any columns are added or the grid is changed.
                    If Not ProductionListItemGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ProductionListItemGrid_DATA.CacheItem)

                    .ProductionListItemGrid.ControlPermissions.RuntimePermissionType = PermissionType.Edit

                    'NOTE: local copy used so all Fields.ProductionListItem references require correct .Data 
                    Dim dataTable As DataTable = ProductionListItemGrid_DATA.CacheItem.Data

                    'bolt on Checkbox expander column for each grid row that can hold all misc message content and only visable when neccessary.
                    Dim expanderColumn As New DataColumn(Fields.ProductionListItemGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {
                        .DefaultValue = True
                    }
                    ' ProductionListItemGrid_Save picks rows to delete by COLUMN_ISDELETED and
                    ' rows to save by COLUMN_HASCHANGED, so these defaults mean freshly loaded
                    ' rows are neither deleted nor saved.
                    dataTable.Columns.Add(expanderColumn)
                    Dim misc1Column As New DataColumn(Fields.ProductionListItemGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {
                        .DefaultValue = False
                    }
                    dataTable.Columns.Add(misc1Column)
                    Dim misc2Column As New DataColumn(Fields.ProductionListItemGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {
                        .DefaultValue = False
                    }
                    dataTable.Columns.Add(misc2Column)

                    'bolt on errrorflag columns
                    Dim errorFlagColumn As New DataColumn(Fields.ProductionListItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {
                        .DefaultValue = False
                    }
                    'IMPORTANT: ADD ALL COLUMNS BEFORE CALLING RefreshGrid()
                    dataTable.Columns.Add(errorFlagColumn)
                    ' COLUMN_ERRORFLAG and COLUMN_ERRORTEXT are filled by
                    ' ProductionListItemGrid_Save when a row fails; error rows carry them back
                    ' into this table below.
                    Dim errorTextColumn As New DataColumn(Fields.ProductionListItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {
                        .DefaultValue = ""
                    }
                    'IMPORTANT: ADD ALL COLUMNS BEFORE CALLING RefreshGrid()
                    dataTable.Columns.Add(errorTextColumn)

                    'apply the pending changes from the property/modal screen to the grid
                    If .ProductionListItemGrid.ErrorData IsNot Nothing Then
                        'Tracking list of internal keys not found in the returned data. This happens where the grid is not refreshed by the search filters
                        'which can occur After an update Or an insert is made. The error may have occured For a different search filter.
                        Dim untrackedProductionListItemIDs As New List(Of String)
                        ' ErrorData is built by ProductionListItemGrid_Save as a Clone of the grid
                        ' data, so its columns match this table's layout once the columns above
                        ' are added, which the positional ItemArray copies below depend on.
                        For Each errorRow As DataRow In .ProductionListItemGrid.ErrorData.Rows
                            'Locate the corresponding row using the Primary Key
                            Dim errorInternalKey As Integer? = errorRow.Field(Of Integer?)(Fields.ProductionListItemGrid_Columns.ProductionListItemID.ColumnName)
                            'is this an updated row or a new row?
                            If errorInternalKey IsNot Nothing Then
                                'Updated row!
                                'Locate the needle
                                Dim needle = From row As DataRow In dataTable.Rows
                                             Where row.Field(Of Integer?)(
                                                Fields.ProductionListItemGrid_Columns.ProductionListItemID.ColumnName
                                                ) = errorInternalKey
                                             Select row
                                ' For example, with three error rows where one ID is missing from
                                ' the new results, that row is listed in the message below, while
                                ' the other two are merged, 3 > 1 holds, and the error button
                                ' becomes visible.
                                If Not needle.Any Then
                                    'There was no corresponding row to update so capture the ProductionListItemID of this error and add it to a list to display to the user later
                                    untrackedProductionListItemIDs.Add($"{Fields.ProductionListItemGrid_Columns.ProductionListItemID.ColumnName}: {errorInternalKey}{vbNewLine & errorRow.Field(Of String)(Fields.ProductionListItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName)}")
                                Else
                                    'Overwrite with error row
                                    dataTable.Rows(dataTable.Rows.IndexOf(needle(0))).ItemArray = errorRow.ItemArray
                                End If
                            Else
                                'New row!
                                'Add the error data to the datasource
                                Dim newRow As DataRow = dataTable.NewRow()
                                newRow.ItemArray = errorRow.ItemArray
                                ' Error rows with no ID are inserted at position 0, so they appear
                                ' above the loaded rows.
                                dataTable.Rows.InsertAt(newRow, 0)
                            End If
                        Next
                        If untrackedProductionListItemIDs.Count > 0 Then
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, untrackedProductionListItemIDs.ToArray)}")
                        End If
                        ' The error button is shown only when at least one error row actually
                        ' landed on the grid.
                        If .ProductionListItemGrid.ErrorData.Rows.Count > untrackedProductionListItemIDs.Count Then
                            Fields.ProductionListItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.View
                        Else
                            Fields.ProductionListItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Restricted
                        End If
                        ' Inserting new rows is turned off while error rows are being shown.
                        .ProductionListItemGrid.IsInsertable = False
                        ' Marking the grid dirty lets the next ProductionListItemGrid_Save retry
                        ' the merged rows, because Save returns early when the grid is not dirty.
                        .ProductionListItemGrid.IsDirty = .ProductionListItemGrid.ErrorData.Rows.Count > untrackedProductionListItemIDs.Count
                    Else
                        Fields.ProductionListItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Restricted
                        .ProductionListItemGrid.IsInsertable = True
                        .ProductionListItemGrid.IsDirty = False
                    End If
                    'Clear the error table
                    .ProductionListItemGrid.ErrorData = Nothing
                    ' ErrorData has already been cleared at this point, so a later save builds it
                    ' again from only that save's failures.
                    .ProductionListItemGrid.RefreshGrid(dataTable)

                    .ProductionListItemGrid.ControlPermissions.DesignPermissionType = PermissionType.Edit
                Else
                    ' With no production list there is nothing to load, so the grid is locked and
                    ' keeps its previous data.
                    .ProductionListItemGrid.ControlPermissions.DesignPermissionType = PermissionType.Restricted
                End If
                .ProductionListItemGrid.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Each of the four lookups is fetched, checked and then pushed into its grid column's
        ''' combo. The first failure throws, which leaves any later combos unrefreshed.
        ''' </summary>
        Private Sub RefreshGridCombos_ProductionListItemGrid()
            With _cfg.Fields
                Dim resultControl As CacheItem
                'Set grid.Combo
                ProductionListItemGrid_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType.Get(False)
                resultControl = ProductionListItemGrid_DATA.ProductTypeID_CACHEITEM
                If Not resultControl.Success Then Throw New ScreenDataException(resultControl)
                ' The success check has already passed, so the null-conditional ?.Data only
                ' matters if a successful result can be Nothing.
                .ProductionListItemGrid.SetComboData(Fields.ProductionListItemGrid_Columns.ProductTypeID, ProductionListItemGrid_DATA.ProductTypeID_CACHEITEM?.Data)

                'Set grid.Combo
                ProductionListItemGrid_DATA.ProductID_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(False)
                resultControl = ProductionListItemGrid_DATA.ProductID_CACHEITEM
                If Not resultControl.Success Then Throw New ScreenDataException(resultControl)
                .ProductionListItemGrid.SetComboData(Fields.ProductionListItemGrid_Columns.ProductID, ProductionListItemGrid_DATA.ProductID_CACHEITEM?.Data)


                'Set grid.Combo
                ProductionListItemGrid_DATA.ProductOptionID_CACHEITEM = RENNONOR.DataLayer.ProductOption.Get(False)
                resultControl = ProductionListItemGrid_DATA.ProductOptionID_CACHEITEM
                If Not resultControl.Success Then Throw New ScreenDataException(resultControl)
                .ProductionListItemGrid.SetComboData(Fields.ProductionListItemGrid_Columns.ProductOptionID, ProductionListItemGrid_DATA.ProductOptionID_CACHEITEM?.Data)


                'Set grid.Combo
                ProductionListItemGrid_DATA.StockLocationID_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(False)
                resultControl = ProductionListItemGrid_DATA.StockLocationID_CACHEITEM
                If Not resultControl.Success Then Throw New ScreenDataException(resultControl)
                .ProductionListItemGrid.SetComboData(Fields.ProductionListItemGrid_Columns.StockLocationID, ProductionListItemGrid_DATA.StockLocationID_CACHEITEM?.Data)

            End With
        End Sub


#End Region
#End Region
#End Region
#Region " Filters "
        ''' <summary>
        ''' On first use, both filters are cleared. The product type list is reloaded into the combo
        ''' on every call while events are suppressed.
        ''' </summary>
        Public Sub RefreshMainFilters()
            With _cfg.Fields
                WFSV.IsSuppressEvents = True
                Try

                If Not _cfg.IsInitialised Then
                    .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                    .DBSearchTextFilterTextBox.Value = Nothing
                End If

                Dim result As CacheItem
                'get the combobox data
                FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType.Get(False, False)
                result = FILTER_PANEL_DATA.ProductTypeID_CACHEITEM
                If Not result.Success Then Throw New ScreenDataException(result)
                ' The combo stores ProductTypeID as its value and shows ProductTypeName as its
                ' text; the grid load and the report both read the selected value.
                .ProductTypeIDFilterComboBox.Initialize(
                    FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data,
                    Silos.ProductType.Fields.ProductTypeID,
                    Silos.ProductType.Fields.ProductTypeName)

                Finally
                WFSV.IsSuppressEvents = False
                End Try

                ' This runs after the Finally, so if the combo data fails to load, the filter
                ' button's permission is left unchanged.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Restricted
                End If
            End With
        End Sub

        ''' <summary>
        ''' Returns True unconditionally, so the filter button is always enabled once
        ''' RefreshMainFilters succeeds.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            With _cfg.Fields
                Return True
            End With
        End Function

#End Region
#Region " Reporting "

        ''' <summary>
        ''' Returns the loaded full name, or Nothing when no record is loaded and the field still
        ''' holds the value cleared by RefreshControls.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            Return _cfg.Fields.ProductionListFullName
        End Function


        ''' <summary>
        ''' The report uses the same filter values and ID as the item grid, so it covers the rows
        ''' the grid shows.
        ''' </summary>
        Public Sub ReportTab_BindReport()
            With _cfg.Fields
                Try
                    .Report_TabReport = New PDF.Report(GetScreenSubTitle(),
                                              .ProductTypeIDFilterComboBox.SelectedText,
                                              .ProductTypeIDFilterComboBox.SelectedValue,
                                              CType(.DBSearchTextFilterTextBox.Value, String),
                                              .ProductionListID)


                Catch ex As CacheItemException
                    ' Only CacheItemException is handled: the report is cleared and its message is
                    ' shown, while any other exception propagates to the caller.
                    .Report_TabReport = Nothing
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                End Try
            End With
        End Sub

#End Region

#Region " Grid Saving "
        ''' <summary>
        ''' Deletions run first, followed by saves of rows that changed and are not deleted. Each
        ''' failure is logged unless it is a validation failure, its row is flagged with the error
        ''' text, and the row is copied into ErrorData. When the grid is not dirty, the previous
        ''' IsSuccess is returned without touching the database.
        ''' </summary>
        Public Function ProductionListItemGrid_Save() As Boolean
            Dim result As ProcResult

            Try
                With _cfg.Fields

                    'ensure that the Grid has been initialised at least once
                    If Not .ProductionListItemGrid.IsDirty Then Return .ProductionListItemGrid.IsSuccess

                    'reset the success and failure counts used to report the save result
                    .ProductionListItemGrid.ResetCounts()

                    'Delete any rows that were deleted by the user
                    For Each deletedRow In .ProductionListItemGrid.Data.AsEnumerable() _
                        .Where(Function(row) row.Field(Of Boolean?)(Fields.ProductionListItemGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault()) _
                        .Select(Function(row) row)
                        'Delete the record on the database
                        result = RENNONOR.DataLayer.ProductionListItem.Delete(
                        deletedRow.Field(Of Integer?)(Silos.ProductionListItem.Fields.ProductionListItemID)
                    )
                        ' A failed row is not removed from the grid; it keeps its flag and text so
                        ' the user can see why it failed.
                        If Not result.Success Then
                            ' Validation failures are not logged; the user sees them only through
                            ' the row's error text.
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            deletedRow.SetField(Fields.ProductionListItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                            deletedRow.SetField(Fields.ProductionListItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' Clone copies the table structure without any rows, so ErrorData
                            ' starts empty with matching columns on the first failure and collects
                            ' every failed row after that.
                            If .ProductionListItemGrid.ErrorData Is Nothing Then .ProductionListItemGrid.ErrorData = .ProductionListItemGrid.Data.Clone
                            .ProductionListItemGrid.ErrorData.ImportRow(deletedRow)
                            ' ErrorCount and SuccessCount were reset by ResetCounts, so they
                            ' describe this save only.
                            .ProductionListItemGrid.ErrorCount += 1
                        Else
                            .ProductionListItemGrid.SuccessCount += 1
                        End If
                    Next

                    'Iterate modified grid rows that haven't been previously deleted                    
                    For Each changedRow In .ProductionListItemGrid.Data.AsEnumerable() _
                            .Where(Function(row)
                                       Dim hasChanged = row.Field(Of Boolean?)(Fields.ProductionListItemGrid_Columns.COLUMN_HASCHANGED.ColumnName)
                                       Dim isDeleted = row.Field(Of Boolean?)(Fields.ProductionListItemGrid_Columns.COLUMN_ISDELETED.ColumnName)
                                       ' Three-valued logic applies to these flags: with
                                       ' hasChanged True and isDeleted Nothing, Not Nothing is
                                       ' Nothing, so the result is Nothing and GetValueOrDefault
                                       ' gives False, which skips the row.
                                       Dim isChanged As Boolean? = hasChanged AndAlso Not isDeleted

                                       'only save rows that have changed and haven't been deleted
                                       Return isChanged.GetValueOrDefault()
                                   End Function) _
                        .Select(Function(row) row)

                        ' A row with a null ProductionListItemID is passed through as is; if it
                        ' fails, the grid refresh treats it as a new row and inserts it at the
                        ' top.
                        result = RENNONOR.DataLayer.ProductionListItem.Save(
                            changedRow.Field(Of Decimal?)(Silos.ProductionListItem.Fields.ActualItemQty),
                            changedRow.Field(Of Integer?)(Silos.ProductionListItem.Fields.ProductID),
                            changedRow.Field(Of Integer?)(Silos.ProductionListItem.Fields.ProductionListID),
                            changedRow.Field(Of Integer?)(Silos.ProductionListItem.Fields.ProductionListItemID),
                            changedRow.Field(Of Integer?)(Silos.ProductionListItem.Fields.ProductOptionID),
                            changedRow.Field(Of Integer?)(Silos.ProductionListItem.Fields.StockLocationID)
                        )

                        ' Failed saves are handled exactly like failed deletes, so one ErrorData
                        ' table can hold both kinds of row.
                        If Not result.Success Then
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            changedRow.SetField(Fields.ProductionListItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                            changedRow.SetField(Fields.ProductionListItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .ProductionListItemGrid.ErrorData Is Nothing Then .ProductionListItemGrid.ErrorData = .ProductionListItemGrid.Data.Clone
                            .ProductionListItemGrid.ErrorData.ImportRow(changedRow)
                            .ProductionListItemGrid.ErrorCount += 1
                        Else
                            .ProductionListItemGrid.SuccessCount += 1
                        End If
                    Next
                End With
                ' The result is read from the grid after the counts above are updated; the empty
                ' Finally has no effect.
                Return _cfg.Fields.ProductionListItemGrid.IsSuccess
            Finally
            End Try
        End Function
#End Region
    End Class
End Namespace
