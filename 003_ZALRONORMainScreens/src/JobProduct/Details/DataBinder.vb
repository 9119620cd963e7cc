' Loads the filter controls and grids of a job-product screen, and saves edits from the main grid
' back through the data layer. Each grid refresh follows the same pattern. It fetches rows and
' throws ScreenDataException on failure, then adds on-screen bookkeeping columns. Next it merges
' back any rows that failed the last save and hands the table to the grid before applying
' permissions. Grid_Save records failed rows in the grid's ErrorData, and the next Refresh_Grid
' reads that table once, puts its rows back on screen and clears it. Every fetch and both report
' builds take their arguments straight from the filter controls, so those controls should hold
' their values before a grid refresh.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Data
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.Enums

Namespace JobProduct.Details

    ''' <summary>
    ''' Works only through _cfg: controls come from its Fields, state flags from the configuration
    ''' itself, and fetched results are kept in cache holders such as Grid_DATA before they are
    ''' bound.
    ''' </summary>
    Public Class DataBinder

#Region "Fields"

        ''' <summary>
        ''' Screen configuration given at construction; it exposes Fields (the controls), the
        ''' initialisation and spawn state, and the abort-and-close state that the tab filter
        ''' handlers set.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Cleared by RefreshControls; nothing in this class sets it to True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Only stores the reference; no control or data is touched until a refresh method is
        ''' called.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

        End Sub

        ''' <summary>
        ''' Resets the screen's data controls on first load and clears the binder's own dirty flag;
        ''' grids and filters are left alone.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields

                ' Raised only around the value assignment below, the same pattern used around the
                ' combo bindings in RefreshMainFilters and the stock allocation tab.
                WFSV.IsSuppressEvents = True

                'Data Controls
                If Not _cfg.IsInitialised Then
                    ' Only the first pass clears the new production list choice; once
                    ' IsInitialised is set, later calls keep whatever the user picked.
                    .NewProductionListID = Nothing
                End If

                WFSV.IsSuppressEvents = False

                'Reset the dirty flag
                IsDirty = False

            End With

        End Sub

        Public Sub SetControlInitialValues()

        End Sub


#Region "Grid_DATA Grid"

        ''' <summary>
        ''' Rebuilds the main job-product grid with JobProductItem child rows and matches saved
        ''' errors by JobProductID. Any failed fetch throws ScreenDataException, which is not caught
        ''' here, so the caller decides how to report it.
        ''' </summary>
        Public Sub Refresh_Grid()

            With _cfg.Fields

                RefreshGridCombos_Grid()

                'Refresh combos local to the grid from the DB
                RefreshGridCombos_Grid()

                'Refresh the grid data from the DB
                Grid_DATA.CacheItem = RENNONOR.DataLayer.JobProduct.Get(.DBSearchTextFilterTextBox.Value, .ClientIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedValue, .IsNotConsumableFilterCheckBox.IsChecked, .JobIDFilterComboBox.SelectedValue, Nothing)
                ' A failed fetch stops the refresh before the grid's rows, permissions or error
                ' state are changed.
                If Not Grid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(Grid_DATA.CacheItem)
                End If

                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Writeable
                Dim data As DataTable = Grid_DATA.CacheItem.Data

                'Child Grids
                Grid_DATA.ChildCacheItem = RENNONOR.DataLayer.JobProductItem.Get(.IsNotConsumableFilterCheckBox.IsChecked, .JobIDFilterComboBox.SelectedValue, Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
                ' Child rows are fetched with only the consumable, job and product type filters;
                ' the search text and client are not passed, unlike the parent fetch.
                If Not Grid_DATA.ChildCacheItem.Success Then
                    Throw New ScreenDataException(Grid_DATA.ChildCacheItem)
                End If
                Dim data_child As DataTable = Grid_DATA.ChildCacheItem.Data

                'Add non-db columns
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                ' Apart from ISVALID, which starts True, these bookkeeping columns start False or
                ' empty, so every fetched row begins unchanged, not deleted and without error;
                ' Grid_Save later reads ISDELETED and HASCHANGED to choose which rows to send.
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = String.Empty})

                'Add any outstanding error data
                If .Grid.ErrorData IsNot Nothing Then
                    ' Collects one message per error row whose key no longer matches any fetched
                    ' row.
                    Dim rowreport As List(Of String) = New List(Of String)
                    For Each errorrow As DataRow In .Grid.ErrorData.Rows
                        ' Error rows are imported by Grid_Save into a schema copy of the grid
                        ' data, so they carry the same columns, bookkeeping ones included, and
                        ' their ItemArray lines up with this freshly built table.
                        Dim JobProductID As Integer? = errorrow.Field(Of Integer?)(Fields.Grid_Columns.JobProductID.ColumnName)
                        If JobProductID IsNot Nothing Then
                            ' A null key in a fetched row makes the comparison Nothing, which the
                            ' Where clause treats as no match, so only rows with the same non-null
                            ' JobProductID are picked.
                            Dim matchingrows = From row As DataRow In data.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.JobProductID.ColumnName) = JobProductID Select row
                            If Not matchingrows.Any() Then
                                ' Each entry is the key column name, a colon, the id, then a line
                                ' break and the error text saved on the row.
                                rowreport.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.JobProductID.ColumnName, JobProductID, vbCrLf & errorrow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                            Else
                                ' Only the first matching row is overwritten, and with the whole
                                ' error row, so the user sees their unsaved values plus ERRORFLAG
                                ' and ERRORTEXT instead of the database values.
                                data.Rows(data.Rows.IndexOf(matchingrows.ElementAtOrDefault(0))).ItemArray = errorrow.ItemArray
                            End If
                        Else
                            ' A null key marks a row that was never stored, so there is nothing to
                            ' match; it is added as a new row instead.
                            Dim newrow As DataRow = data.NewRow

                            'RalnoRo Standard - Make sure the newrow columns are the same as the errorrow columns
                            newrow.ItemArray = errorrow.ItemArray

                            ' Each keyless error row goes to index 0, so they end up above the
                            ' fetched rows in reverse order: error rows A then B leave B at index
                            ' 0 and A at index 1.
                            data.Rows.InsertAt(newrow, 0)
                        End If
                    Next
                    ' Rows in the report are not placed on the grid, and their edits are gone once
                    ' ErrorData is cleared below.
                    If rowreport.Count > 0 Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowreport.ToArray())))
                    End If

                    'See if there are any non error rows left - if so then enable the error button.
                    If .Grid.ErrorData.Rows.Count > rowreport.Count Then
                        ' The count test is true when at least one error row landed on the grid: 3
                        ' error rows with 1 unmatched gives 3 > 1, while 2 rows both unmatched
                        ' gives 2 > 2, which is false and hides the button; the same test marks
                        ' the grid dirty so restored rows can be saved again.
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Clickable
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden_Disabled
                    End If

                    'Only need to set dirty when user initiated
                    .Grid.IsDirty = .Grid.ErrorData.Rows.Count > rowreport.Count
                Else

                    'Make sure the error button is disabled
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden_Disabled

                    'Dont need to set dirty when no save error has occured.
                    .Grid.IsDirty = False
                End If
                ' Error data is consumed once: clearing it here keeps the next refresh from
                ' re-applying the same failures.
                .Grid.ErrorData = Nothing

                ' Parent and child tables are passed together; grids without child rows pass
                ' Nothing instead.
                .Grid.RefreshGrid(data, data_child)

                'Now that the data is in the grid, apply desired user permissions
                .Grid.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

#End Region


#Region "JobProduct_TotalGrid Grid"

        ''' <summary>
        ''' Rebuilds the totals grid from JobProduct_Total with ProductionListItem rows as children.
        ''' Unlike the main grid, its fetch also passes IsCurrentFilter and the in-stock, on-order
        ''' and purchase requisition tab checkboxes, and saved errors are matched by RowNo instead
        ''' of a database id.
        ''' </summary>
        Public Sub Refresh_JobProduct_TotalGrid()

            With _cfg.Fields

                'Refresh the grid data from the DB
                JobProduct_TotalGrid_DATA.CacheItem = RENNONOR.DataLayer.JobProduct_Total.Get(.DBSearchTextFilterTextBox.Value, .ClientIDFilterComboBox.SelectedValue, .IsCurrentFilter, .JobProduct_Total_IsInstockFilterCheckBox.IsChecked, .IsNotConsumableFilterCheckBox.IsChecked, .JobProduct_Total_IsOnOrderFilterCheckBox.IsChecked, .JobProduct_Total_IsPurchaseReqFilterCheckBox.IsChecked, .JobIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedValue)
                ' Throws before any grid state changes; the exception passes to the caller.
                If Not JobProduct_TotalGrid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(JobProduct_TotalGrid_DATA.CacheItem)
                End If

                .JobProduct_TotalGrid.ControlPermissions.RuntimePermissionType = PermissionType.Writeable
                Dim data As DataTable = JobProduct_TotalGrid_DATA.CacheItem.Data

                'Child Grids
                JobProduct_TotalGrid_DATA.ChildCacheItem = RENNONOR.DataLayer.ProductionListItem.Get(.DBSearchTextFilterTextBox.Value, .JobIDFilterComboBox.SelectedValue, Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
                ' Either fetch failing aborts the whole refresh, so the grid is never loaded with
                ' parents but no children; this child fetch takes the search text but not the
                ' client or IsCurrentFilter.
                If Not JobProduct_TotalGrid_DATA.ChildCacheItem.Success Then
                    Throw New ScreenDataException(JobProduct_TotalGrid_DATA.ChildCacheItem)
                End If
                Dim data_child As DataTable = JobProduct_TotalGrid_DATA.ChildCacheItem.Data

                'Add non-db columns
                data.Columns.Add(New DataColumn(Fields.JobProduct_TotalGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                ' Same five bookkeeping columns as the main grid, here under this grid's own
                ' column definitions; the error merge below depends on them.
                data.Columns.Add(New DataColumn(Fields.JobProduct_TotalGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.JobProduct_TotalGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.JobProduct_TotalGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.JobProduct_TotalGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = String.Empty})

                'Add any outstanding error data
                If .JobProduct_TotalGrid.ErrorData IsNot Nothing Then
                    Dim rowreport As List(Of String) = New List(Of String)
                    For Each errorrow As DataRow In .JobProduct_TotalGrid.ErrorData.Rows
                        ' RowNo is the merge key for this grid: an error row with a null RowNo
                        ' goes in as a new top row, and one whose RowNo matches nothing is only
                        ' reported.
                        Dim RowNo As Integer? = errorrow.Field(Of Integer?)(Fields.JobProduct_TotalGrid_Columns.RowNo.ColumnName)
                        If RowNo IsNot Nothing Then
                            ' Only rows with the same non-null RowNo qualify; a null on either
                            ' side compares as Nothing and is skipped.
                            Dim matchingrows = From row As DataRow In data.Rows Where row.Field(Of Integer?)(Fields.JobProduct_TotalGrid_Columns.RowNo.ColumnName) = RowNo Select row
                            If Not matchingrows.Any() Then
                                rowreport.Add(String.Format("{0}: {1}{2}", Fields.JobProduct_TotalGrid_Columns.RowNo.ColumnName, RowNo, vbCrLf & errorrow.Field(Of String)(Fields.JobProduct_TotalGrid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                            Else
                                ' The matched row takes every value of the error row, bookkeeping
                                ' columns included.
                                data.Rows(data.Rows.IndexOf(matchingrows.ElementAtOrDefault(0))).ItemArray = errorrow.ItemArray
                            End If
                        Else
                            Dim newrow As DataRow = data.NewRow

                            'RalnoRo Standard - Make sure the newrow columns are the same as the errorrow columns
                            newrow.ItemArray = errorrow.ItemArray

                            data.Rows.InsertAt(newrow, 0)
                        End If
                    Next
                    ' One message box lists every lost row, each shown as the RowNo column name,
                    ' its value and its error text.
                    If rowreport.Count > 0 Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowreport.ToArray())))
                    End If

                    'See if there are any non error rows left - if so then enable the error button.
                    If .JobProduct_TotalGrid.ErrorData.Rows.Count > rowreport.Count Then
                        ' Example: ErrorData with 4 rows, all 4 reported, gives 4 > 4, which is
                        ' false, so the error button is hidden and the grid is left clean.
                        Fields.JobProduct_TotalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Clickable
                    Else
                        Fields.JobProduct_TotalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden_Disabled
                    End If

                    'Only need to set dirty when user initiated
                    .JobProduct_TotalGrid.IsDirty = .JobProduct_TotalGrid.ErrorData.Rows.Count > rowreport.Count
                Else

                    'Make sure the error button is disabled
                    Fields.JobProduct_TotalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden_Disabled

                    'Dont need to set dirty when no save error has occured.
                    .JobProduct_TotalGrid.IsDirty = False
                End If
                ' Cleared whether or not any row was merged, so the next refresh starts without
                ' stale errors.
                .JobProduct_TotalGrid.ErrorData = Nothing

                ' This grid receives both tables, like the main grid.
                .JobProduct_TotalGrid.RefreshGrid(data, data_child)

                'Now that the data is in the grid, apply desired user permissions
                .JobProduct_TotalGrid.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

#End Region


#Region "StockAllocationGrid Grid"

        ''' <summary>
        ''' Rebuilds the stock allocation grid without child rows. Its fetch adds the tab's purchase
        ''' order filter to the main filters, and saved errors are merged by StockAllocationID.
        ''' </summary>
        Public Sub Refresh_StockAllocationGrid()

            With _cfg.Fields

                'Refresh the grid data from the DB
                StockAllocationGrid_DATA.CacheItem = RENNONOR.DataLayer.StockAllocation.Get(.DBSearchTextFilterTextBox.Value, .ClientIDFilterComboBox.SelectedValue, .JobIDFilterComboBox.SelectedValue, Nothing, .ProductTypeIDFilterComboBox.SelectedValue, .StockAllocation_PurchaseOrderIDFilterComboBox.SelectedValue)

                ' A failed fetch throws before the stock allocation grid is touched.
                If Not StockAllocationGrid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(StockAllocationGrid_DATA.CacheItem)
                End If

                .StockAllocationGrid.ControlPermissions.RuntimePermissionType = PermissionType.Writeable
                Dim data As DataTable = StockAllocationGrid_DATA.CacheItem.Data

                'Add non-db columns
                data.Columns.Add(New DataColumn(Fields.StockAllocationGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                data.Columns.Add(New DataColumn(Fields.StockAllocationGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.StockAllocationGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.StockAllocationGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.StockAllocationGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = String.Empty})

                'Add any outstanding error data
                If .StockAllocationGrid.ErrorData IsNot Nothing Then
                    Dim rowreport As List(Of String) = New List(Of String)
                    For Each errorrow As DataRow In .StockAllocationGrid.ErrorData.Rows
                        ' A null StockAllocationID sends the error row to the top as a new row; a
                        ' non-null one that matches nothing is only reported.
                        Dim StockAllocationID As Integer? = errorrow.Field(Of Integer?)(Fields.StockAllocationGrid_Columns.StockAllocationID.ColumnName)
                        If StockAllocationID IsNot Nothing Then
                            Dim matchingrows = From row As DataRow In data.Rows Where row.Field(Of Integer?)(Fields.StockAllocationGrid_Columns.StockAllocationID.ColumnName) = StockAllocationID Select row
                            If Not matchingrows.Any() Then
                                rowreport.Add(String.Format("{0}: {1}{2}", Fields.StockAllocationGrid_Columns.StockAllocationID.ColumnName, StockAllocationID, vbCrLf & errorrow.Field(Of String)(Fields.StockAllocationGrid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                            Else
                                ' Writing through data.Rows at the found index overwrites that row
                                ' in place, so it keeps its position in the table.
                                data.Rows(data.Rows.IndexOf(matchingrows.ElementAtOrDefault(0))).ItemArray = errorrow.ItemArray
                            End If
                        Else
                            Dim newrow As DataRow = data.NewRow

                            'RalnoRo Standard - Make sure the newrow columns are the same as the errorrow columns
                            newrow.ItemArray = errorrow.ItemArray

                            data.Rows.InsertAt(newrow, 0)
                        End If
                    Next
                    ' The message appears only when at least one row was lost; a fully merged
                    ' error set raises no message.
                    If rowreport.Count > 0 Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowreport.ToArray())))
                    End If

                    'See if there are any non error rows left - if so then enable the error button.
                    If .StockAllocationGrid.ErrorData.Rows.Count > rowreport.Count Then
                        Fields.StockAllocationGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Clickable
                    Else
                        Fields.StockAllocationGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden_Disabled
                    End If

                    'Only need to set dirty when user initiated
                    .StockAllocationGrid.IsDirty = .StockAllocationGrid.ErrorData.Rows.Count > rowreport.Count
                Else

                    'Make sure the error button is disabled
                    Fields.StockAllocationGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden_Disabled

                    'Dont need to set dirty when no save error has occured.
                    .StockAllocationGrid.IsDirty = False
                End If
                ' Cleared before RefreshGrid so the grid no longer holds the table just merged.
                .StockAllocationGrid.ErrorData = Nothing

                ' No child table for this grid.
                .StockAllocationGrid.RefreshGrid(data, Nothing)

                'Now that the data is in the grid, apply desired user permissions
                .StockAllocationGrid.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

#End Region


#Region "BOMCostingGrid Grid"

        ''' <summary>
        ''' Builds the BOM costing grid from the same JobProduct_Total fetch as the totals grid, but
        ''' with the in-stock, on-order and purchase requisition flags fixed at False, so those tab
        ''' checkboxes have no effect here. No child rows are loaded, and saved errors are merged by
        ''' RowNo.
        ''' </summary>
        Public Sub Refresh_BOMCostingGrid()

            With _cfg.Fields

                'Refresh the grid data from the DB
                BOMCostingGrid_DATA.CacheItem = RENNONOR.DataLayer.JobProduct_Total.Get(.DBSearchTextFilterTextBox.Value, .ClientIDFilterComboBox.SelectedValue, .IsCurrentFilter, False, .IsNotConsumableFilterCheckBox.IsChecked, False, False, .JobIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedValue)

                If Not BOMCostingGrid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(BOMCostingGrid_DATA.CacheItem)
                End If

                .BOMCostingGrid.ControlPermissions.RuntimePermissionType = PermissionType.Writeable
                Dim data As DataTable = BOMCostingGrid_DATA.CacheItem.Data

                'Add non-db columns
                data.Columns.Add(New DataColumn(Fields.BOMCostingGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                data.Columns.Add(New DataColumn(Fields.BOMCostingGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.BOMCostingGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.BOMCostingGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.BOMCostingGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = String.Empty})

                'Add any outstanding error data
                If .BOMCostingGrid.ErrorData IsNot Nothing Then
                    Dim rowreport As List(Of String) = New List(Of String)
                    For Each errorrow As DataRow In .BOMCostingGrid.ErrorData.Rows
                        Dim RowNo As Integer? = errorrow.Field(Of Integer?)(Fields.BOMCostingGrid_Columns.RowNo.ColumnName)
                        If RowNo IsNot Nothing Then
                            ' If several fetched rows share the RowNo, only the first is
                            ' overwritten by the error row.
                            Dim matchingrows = From row As DataRow In data.Rows Where row.Field(Of Integer?)(Fields.BOMCostingGrid_Columns.RowNo.ColumnName) = RowNo Select row
                            If Not matchingrows.Any() Then
                                rowreport.Add(String.Format("{0}: {1}{2}", Fields.BOMCostingGrid_Columns.RowNo.ColumnName, RowNo, vbCrLf & errorrow.Field(Of String)(Fields.BOMCostingGrid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                            Else
                                data.Rows(data.Rows.IndexOf(matchingrows.ElementAtOrDefault(0))).ItemArray = errorrow.ItemArray
                            End If
                        Else
                            Dim newrow As DataRow = data.NewRow

                            'RalnoRo Standard - Make sure the newrow columns are the same as the errorrow columns
                            newrow.ItemArray = errorrow.ItemArray

                            ' Keyless error rows go in above all fetched rows.
                            data.Rows.InsertAt(newrow, 0)
                        End If
                    Next
                    If rowreport.Count > 0 Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowreport.ToArray())))
                    End If

                    'See if there are any non error rows left - if so then enable the error button.
                    If .BOMCostingGrid.ErrorData.Rows.Count > rowreport.Count Then
                        Fields.BOMCostingGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Clickable
                    Else
                        Fields.BOMCostingGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden_Disabled
                    End If

                    'Only need to set dirty when user initiated
                    .BOMCostingGrid.IsDirty = .BOMCostingGrid.ErrorData.Rows.Count > rowreport.Count
                Else

                    'Make sure the error button is disabled
                    Fields.BOMCostingGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden_Disabled

                    'Dont need to set dirty when no save error has occured.
                    .BOMCostingGrid.IsDirty = False
                End If
                ' Consumed once, as in the other grids.
                .BOMCostingGrid.ErrorData = Nothing

                ' No child table for this grid.
                .BOMCostingGrid.RefreshGrid(data, Nothing)

                'Now that the data is in the grid, apply desired user permissions
                .BOMCostingGrid.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

#End Region


#Region "BOMSignOutGrid Grid"

        ''' <summary>
        ''' Builds the BOM sign-out grid with exactly the same fetch arguments as the BOM costing
        ''' grid, including the three flags fixed at False; only the target grid, its cache holder
        ''' and its column definitions differ.
        ''' </summary>
        Public Sub Refresh_BOMSignOutGrid()

            With _cfg.Fields

                'Refresh the grid data from the DB
                BOMSignOutGrid_DATA.CacheItem = RENNONOR.DataLayer.JobProduct_Total.Get(.DBSearchTextFilterTextBox.Value, .ClientIDFilterComboBox.SelectedValue, .IsCurrentFilter, False, .IsNotConsumableFilterCheckBox.IsChecked, False, False, .JobIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedValue)

                ' A failed fetch throws before the sign-out grid is touched.
                If Not BOMSignOutGrid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(BOMSignOutGrid_DATA.CacheItem)
                End If

                .BOMSignOutGrid.ControlPermissions.RuntimePermissionType = PermissionType.Writeable
                Dim data As DataTable = BOMSignOutGrid_DATA.CacheItem.Data

                'Add non-db columns
                data.Columns.Add(New DataColumn(Fields.BOMSignOutGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                data.Columns.Add(New DataColumn(Fields.BOMSignOutGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.BOMSignOutGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.BOMSignOutGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.BOMSignOutGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = String.Empty})

                'Add any outstanding error data
                If .BOMSignOutGrid.ErrorData IsNot Nothing Then
                    Dim rowreport As List(Of String) = New List(Of String)
                    For Each errorrow As DataRow In .BOMSignOutGrid.ErrorData.Rows
                        ' An error row found by RowNo replaces the fetched row, one with a null
                        ' RowNo is added at the top, and one with an unknown RowNo is only listed
                        ' for the message.
                        Dim RowNo As Integer? = errorrow.Field(Of Integer?)(Fields.BOMSignOutGrid_Columns.RowNo.ColumnName)
                        If RowNo IsNot Nothing Then
                            Dim matchingrows = From row As DataRow In data.Rows Where row.Field(Of Integer?)(Fields.BOMSignOutGrid_Columns.RowNo.ColumnName) = RowNo Select row
                            If Not matchingrows.Any() Then
                                rowreport.Add(String.Format("{0}: {1}{2}", Fields.BOMSignOutGrid_Columns.RowNo.ColumnName, RowNo, vbCrLf & errorrow.Field(Of String)(Fields.BOMSignOutGrid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                            Else
                                ' The whole error row replaces the first fetched row with that
                                ' RowNo.
                                data.Rows(data.Rows.IndexOf(matchingrows.ElementAtOrDefault(0))).ItemArray = errorrow.ItemArray
                            End If
                        Else
                            Dim newrow As DataRow = data.NewRow

                            'RalnoRo Standard - Make sure the newrow columns are the same as the errorrow columns
                            newrow.ItemArray = errorrow.ItemArray

                            data.Rows.InsertAt(newrow, 0)
                        End If
                    Next
                    ' Lost rows are reported together in a single message box.
                    If rowreport.Count > 0 Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowreport.ToArray())))
                    End If

                    'See if there are any non error rows left - if so then enable the error button.
                    If .BOMSignOutGrid.ErrorData.Rows.Count > rowreport.Count Then
                        Fields.BOMSignOutGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Clickable
                    Else
                        ' Hidden when every error row was lost, leaving no restored row for the
                        ' error button to act on.
                        Fields.BOMSignOutGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden_Disabled
                    End If

                    'Only need to set dirty when user initiated
                    .BOMSignOutGrid.IsDirty = .BOMSignOutGrid.ErrorData.Rows.Count > rowreport.Count
                Else

                    'Make sure the error button is disabled
                    Fields.BOMSignOutGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden_Disabled

                    'Dont need to set dirty when no save error has occured.
                    .BOMSignOutGrid.IsDirty = False
                End If
                ' Cleared here so a later refresh starts without these errors.
                .BOMSignOutGrid.ErrorData = Nothing

                ' No child table for this grid.
                .BOMSignOutGrid.RefreshGrid(data, Nothing)

                'Now that the data is in the grid, apply desired user permissions
                .BOMSignOutGrid.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

#End Region


        ''' <summary>
        ''' Loads the product option list and binds it to the ProductOptionID column's dropdown in
        ''' the main grid; the fetch takes no filter arguments.
        ''' </summary>
        Private Sub RefreshGridCombos_Grid()

            With _cfg.Fields

                Grid_DATA.ProductOptionID_CACHEITEM = RENNONOR.DataLayer.ProductOption.Get()
                ' Throws before SetComboData is reached, so a failed load does not rebind the
                ' column.
                If Not Grid_DATA.ProductOptionID_CACHEITEM.Success Then
                    Throw New ScreenDataException(Grid_DATA.ProductOptionID_CACHEITEM)
                End If
                ' Bound through the column definition, so only the ProductOptionID column uses
                ' this list.
                .Grid.SetComboData(Fields.Grid_Columns.ProductOptionID, Grid_DATA.ProductOptionID_CACHEITEM?.Data)

            End With

        End Sub

        ''' <summary>
        ''' Fills the main filter panel. On first load it blanks every filter and applies spawn
        ''' values, then reloads the client and product type lists, and loads the job list only when
        ''' a client is chosen. The filter button is enabled only if Filters_IsValid holds
        ''' afterwards. Fetch failures throw ScreenDataException to the caller.
        ''' </summary>
        Public Sub RefreshMainFilters()

            With _cfg.Fields

                WFSV.IsSuppressEvents = True
                Try

                ' Before initialisation every main filter is blanked, so the spawn values applied
                ' below are the only preset values.
                If Not _cfg.IsInitialised Then
                    .ClientIDFilterComboBox.SelectedValue = Nothing
                    .JobIDFilterComboBox.SelectedValue = Nothing
                    .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                    .DBSearchTextFilterTextBox.Value = Nothing
                    .IsNotConsumableFilterCheckBox.IsChecked = False
                    .IsCurrentFilter = False
                End If

                'FILTER PANEL COMBO BINDING
                'Client
                FILTER_PANEL_DATA.ClientID_CACHEITEM = RENNONOR.DataLayer.Client_SimpleList.Get(False)
                If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM)
                ' Initialize rebinds the client list. A spawned screen then preselects its
                ' ClientID, but only before initialisation, so a later refresh keeps the user's
                ' client.
                .ClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)
                If Not _cfg.IsInitialised Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        .ClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ClientID
                    End If
                End If

                'Product Type
                FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType.Get(False, False)
                If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM)
                ' Product types are loaded with both arguments False; no spawn value is applied to
                ' this combo.
                .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPEID, ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPENAME)
                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        ' For a plain first open the consumable box is forced off; a spawned open
                        ' leaves it as it is.
                        .IsNotConsumableFilterCheckBox.IsChecked = False
                    End If
                End If
                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        .IsCurrentFilter = False
                    End If
                End If

                ' The job list depends on the client, so it is fetched only when the client combo
                ' holds a value, including a client just set from spawn parameters.
                If .ClientIDFilterComboBox.SelectedValue IsNot Nothing Then


                    'Job
                    FILTER_PANEL_DATA.JobID_CACHEITEM = RENNONOR.DataLayer.Job_SimpleList.Get(.ClientIDFilterComboBox.SelectedValue, True)
                    If Not FILTER_PANEL_DATA.JobID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.JobID_CACHEITEM)
                    ' Jobs are fetched for the selected client with the second argument True; the
                    ' spawn JobID is applied only on first load, after the list is bound.
                    .JobIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobID_CACHEITEM.Data, Job_SimpleList.Fields.JOBID, Job_SimpleList.Fields.JOBFULLNAME)
                    If Not _cfg.IsInitialised Then
                        If _cfg.SpawnParameters.HasSpawnCallValue Then
                            .JobIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.JobID
                        End If
                    End If

                    ' With a client chosen the job combo becomes writeable. With none it falls
                    ' back to Clickable without being rebound, and Filters_IsValid fails anyway
                    ' because the client is empty.
                    .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Writeable
                Else
                    .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Clickable
                End If

                Finally
                ' Lowered in Finally so an exception from any fetch above cannot leave event
                ' suppression on.
                WFSV.IsSuppressEvents = False
                End Try

                'Main filter button disable logic
                If _cfg.DataBinder.Filters_IsValid Then
                    ' The filter button is writeable only when both client and job are chosen;
                    ' this check runs after suppression ends and outside the Try.
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Writeable
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden_Disabled
                End If

            End With

        End Sub


        ''' <summary>
        ''' Clears the three tab checkboxes on first use of the totals tab. Any failure is turned
        ''' into an abort-and-close on the configuration. The Finally raises a critical screen error
        ''' whenever that abort state is set, including one set before this call.
        ''' </summary>
        Public Sub RefreshTabFilters_JobProduct_TotalTab()

            Try

                With _cfg.Fields

                    If Not _cfg.JobProduct_TotalTab_IsInitialised Then
                        .JobProduct_Total_IsPurchaseReqFilterCheckBox.IsChecked = False
                    End If
                    If Not _cfg.JobProduct_TotalTab_IsInitialised Then
                        .JobProduct_Total_IsOnOrderFilterCheckBox.IsChecked = False
                    End If
                    If Not _cfg.JobProduct_TotalTab_IsInitialised Then
                        .JobProduct_Total_IsInstockFilterCheckBox.IsChecked = False
                    End If

                End With

            Catch ex As ScreenDataException

                ' ScreenDataException carries its own error type and user message; any other
                ' exception is recorded as an unhandled screen error with its stack trace.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

            Finally

                ' Checked after both success and failure, so this method is where a pending abort
                ' is reported.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Loads the purchase order filter for the stock allocation tab from the selected job;
        ''' without a job, the combo's selection is cleared and it is left Clickable. Errors are
        ''' handled the same way as in RefreshTabFilters_JobProduct_TotalTab.
        ''' </summary>
        Public Sub RefreshTabFilters_StockAllocationTab()

            Try

                With _cfg.Fields

                    If .JobIDFilterComboBox.SelectedValue IsNot Nothing Then

                        'Refresh combos local to the filter panel from the DB
                        TAB_STOCKALLOCATION_FILTER_DATA.PurchaseOrderID_CACHEITEM = RENNONOR.DataLayer.PurchaseOrder_ByJob.Get(.JobIDFilterComboBox.SelectedValue)
                        ' A failed purchase order load throws inside the Try and ends in
                        ' abort-and-close before the combo is rebound.
                        If Not TAB_STOCKALLOCATION_FILTER_DATA.PurchaseOrderID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_STOCKALLOCATION_FILTER_DATA.PurchaseOrderID_CACHEITEM)

                        WFSV.IsSuppressEvents = True
                        ' Only the rebinding is wrapped in event suppression; the permission
                        ' change below is not.
                        .StockAllocation_PurchaseOrderIDFilterComboBox.Initialize(TAB_STOCKALLOCATION_FILTER_DATA.PurchaseOrderID_CACHEITEM.Data, PurchaseOrder_ByJob.Fields.PURCHASEORDERID, PurchaseOrder_ByJob.Fields.PURCHASEORDERNO)
                        WFSV.IsSuppressEvents = False

                        .StockAllocation_PurchaseOrderIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Writeable
                    Else
                        ' Without a job, any purchase order chosen earlier is cleared so the stock
                        ' allocation fetch does not filter by an order loaded for another job.
                        .StockAllocation_PurchaseOrderIDFilterComboBox.SelectedValue = Nothing
                        .StockAllocation_PurchaseOrderIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Clickable
                    End If

                    If .JobIDFilterComboBox.SelectedValue IsNot Nothing Then

                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

            Finally

                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Main filters are valid only when both client and job have a value; product type, search
        ''' text and the checkboxes are optional. RefreshMainFilters reads this result to show or
        ''' hide the filter button.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean

            With _cfg.Fields

                If .ClientIDFilterComboBox.SelectedValue Is Nothing Then
                    Return False
                End If

                If .JobIDFilterComboBox.SelectedValue Is Nothing Then
                    Return False
                End If

                Return True

            End With

        End Function

        ''' <summary>
        ''' Always True; the totals tab adds no required filter.
        ''' </summary>
        Public Function JobProduct_TotalTabFilters_IsValid() As Boolean

            With _cfg.Fields

                Return True

            End With

        End Function

        ''' <summary>
        ''' Always True as well; the purchase order filter is optional.
        ''' </summary>
        Public Function StockAllocationTabFilters_IsValid() As Boolean

            With _cfg.Fields

                Return True

            End With

        End Function


#Region "IReportTabHost Implementations"

        ''' <summary>
        ''' Builds the BOM costing PDF report from the current main filters, passing each combo's
        ''' display text alongside its value. A CacheItemException clears the tab's report and shows
        ''' its user message; any other exception reaches the caller.
        ''' </summary>
        Public Sub BOMCostingReportTab_BindReport()

            With _cfg.Fields

                Try

                    .BOMCostingReport_TabReport = New Common.Reports.BOMCosting.PDF.Report(.ClientIDFilterComboBox.SelectedText, .ClientIDFilterComboBox.SelectedValue, .JobIDFilterComboBox.SelectedText, .JobIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedText, .ProductTypeIDFilterComboBox.SelectedValue, .DBSearchTextFilterTextBox.Value, .IsNotConsumableFilterCheckBox.IsChecked, .IsCurrentFilter)

                Catch ex As CacheItemException

                    ' Setting the report to Nothing means a failed build leaves no earlier report
                    ' assigned to the tab.
                    .BOMCostingReport_TabReport = Nothing
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)

                End Try

            End With

        End Sub

        ''' <summary>
        ''' Same as the costing tab, but builds the sign-out sheet report with the same nine filter
        ''' arguments in the same order.
        ''' </summary>
        Public Sub BOMSignOutSheetTab_BindReport()

            With _cfg.Fields

                Try

                    .BOMSignOutSheet_TabReport = New Common.Reports.BOMSignOut.PDF.Report(.ClientIDFilterComboBox.SelectedText, .ClientIDFilterComboBox.SelectedValue, .JobIDFilterComboBox.SelectedText, .JobIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedText, .ProductTypeIDFilterComboBox.SelectedValue, .DBSearchTextFilterTextBox.Value, .IsNotConsumableFilterCheckBox.IsChecked, .IsCurrentFilter)

                Catch ex As CacheItemException

                    ' On a CacheItemException the sign-out report is cleared and the user message
                    ' is shown, as for the costing report.
                    .BOMSignOutSheet_TabReport = Nothing
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)

                End Try

            End With

        End Sub

#End Region


#Region "IGrid Implementations"

        ''' <summary>
        ''' Sends the main grid's pending deletes and then its changed rows to the data layer, and
        ''' returns the grid's IsSuccess. Nothing is sent when the grid is not dirty. Each failed
        ''' row is flagged, given its error text and copied into ErrorData, which the next
        ''' Refresh_Grid merges back onto the screen.
        ''' </summary>
        Public Function Grid_Save() As Boolean

            With _cfg.Fields

                If .Grid.IsDirty Then

                    ' Success and error counts restart at zero, so they count only this save.
                    .Grid.ResetCounts()

                    ' GetValueOrDefault turns a null ISDELETED into False, so only rows explicitly
                    ' marked deleted are sent for deletion.
                    For Each deletedRow In (From row As DataRow In .Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault() Select row)

                        ' Deletes run before saves, and the changed-row query excludes deleted
                        ' rows, so a row marked both deleted and changed is only deleted.
                        Dim result As ProcResult = RENNONOR.DataLayer.JobProduct.Delete(deletedRow.Field(Of Integer?)(Common.DAL.Silos.JobProduct.Fields.JOBPRODUCTID))
                        If Not result.Success Then
                            ' Validation failures are shown on the row only; other failures are
                            ' also logged.
                            If result.IsNotValidation Then
                                MainForm.LogScreenProcResultError(result)
                            End If
                            deletedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                            deletedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .Grid.ErrorData Is Nothing Then
                                ' Clone copies only the schema, so ErrorData starts empty with the
                                ' same columns, bookkeeping ones included; ImportRow then copies
                                ' the failed row with its new error flag and text.
                                .Grid.ErrorData = .Grid.Data.Clone
                            End If
                            .Grid.ErrorData.ImportRow(deletedRow)
                            .Grid.ErrorCount += 1
                        Else
                            .Grid.SuccessCount += 1
                        End If

                    Next

                    ' A row is saved only when HASCHANGED is True and ISDELETED is False; a null
                    ' in either makes the condition Nothing, and the row is skipped.
                    For Each changedRow In (From row As DataRow In .Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) Select row)

                        ' Only quantity, job, id, product and option are sent; the other columns
                        ' in the row are not passed to this call.
                        Dim result = RENNONOR.DataLayer.JobProduct.Save(changedRow.Field(Of Decimal?)(Common.DAL.Silos.JobProduct.Fields.ITEMQTY), changedRow.Field(Of Integer?)(Common.DAL.Silos.JobProduct.Fields.JOBID), changedRow.Field(Of Integer?)(Common.DAL.Silos.JobProduct.Fields.JOBPRODUCTID), changedRow.Field(Of Integer?)(Common.DAL.Silos.JobProduct.Fields.PRODUCTID), changedRow.Field(Of Integer?)(Common.DAL.Silos.JobProduct.Fields.PRODUCTOPTIONID))
                        If Not result.Success Then
                            If result.IsNotValidation Then
                                MainForm.LogScreenProcResultError(result)
                            End If
                            changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                            changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .Grid.ErrorData Is Nothing Then
                                .Grid.ErrorData = .Grid.Data.Clone
                            End If
                            ' Failures from both loops gather in the same ErrorData table, so one
                            ' refresh restores failed deletes and failed saves together; a failed
                            ' delete comes back still marked ISDELETED.
                            .Grid.ErrorData.ImportRow(changedRow)
                            .Grid.ErrorCount += 1
                        Else
                            .Grid.SuccessCount += 1
                        End If

                    Next

                End If

                ' Also returned when nothing was sent because the grid was clean; in that case the
                ' counts left from the previous save are still in place.
                Return .Grid.IsSuccess

            End With

        End Function

#End Region


#End Region

    End Class

End Namespace
