' Loads the production list screen's filter controls and grid from the data layer and keeps the
' grid's row state and permissions in step with them. RefreshMainFilters fills the filter combo
' boxes while control events are suppressed, then uses Filters_IsValid to enable or deny the
' filter button. Refresh_Grid queries production lists using the current filter values, adds
' status columns, overlays any pending error rows from the grid, and rebinds it. Both methods work
' through the controls on _cfg.Fields and the Grid_DATA and FILTER_PANEL_DATA caches, and any
' unsuccessful data-layer result raises ScreenDataException.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Security
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL

Namespace ProductionList.List
    Public Class DataBinder
        ''' <summary>
        ''' Supplies the screen's controls, its initialisation state, its spawn parameters and the
        ''' DataBinder used for filter validation.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Reloads the grid rows; if the query fails, the exception is thrown before the grid or
        ''' its permissions are changed.
        ''' </summary>
        Public Sub Refresh_Grid()
            With _cfg.Fields
                Grid_DATA.CacheItem = RENNONOR.DataLayer.ProductionList_List.Get(.DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .ClientIDFilterComboBox.SelectedValue, .IsUnconfirmedFilterCheckBox.IsChecked.Value, .JobIDFilterComboBox.SelectedValue, .ProductionListTypeIDFilterComboBox.SelectedValue)
                If Not Grid_DATA.CacheItem.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False)

                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                Dim gridData As DataTable = Grid_DATA.CacheItem.Data

                ' Every fetched row starts valid, not deleted, unchanged and without error. Error
                ' rows are copied in whole through ItemArray, so their column order must match
                ' this extended layout.
                gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = String.Empty})

                If .Grid.ErrorData IsNot Nothing Then
                    Dim errors As New List(Of String)
                    For Each errRow As DataRow In .Grid.ErrorData.Rows
                        ' An error row with an ID refers to an existing record; one without an ID
                        ' is a new row that was never saved.
                        Dim id? As Integer = errRow.Field(Of Integer?)(Fields.Grid_Columns.ProductionListID.ColumnName)
                        If id IsNot Nothing Then
                            Dim targetRows = From row As DataRow In gridData.Rows
                                             Where row.Field(Of Integer?)(Fields.Grid_Columns.ProductionListID.ColumnName) = id
                                             Select row
                            ' For example, an error row for ID 42 that is no longer in the fresh
                            ' data cannot be shown, so the message lists "ProductionListID: 42"
                            ' followed by its error text.
                            If Not targetRows.Any Then
                                errors.Add($"{Fields.Grid_Columns.ProductionListID.ColumnName}: {id}{vbNewLine & errRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)}")
                            Else
                                ' Only the first matching row is replaced, and all of its values
                                ' are overwritten, so the user's unsaved values and error text
                                ' come back.
                                Dim targetRowIndex As Integer = gridData.Rows.IndexOf(targetRows(0))
                                gridData.Rows(targetRowIndex).ItemArray = errRow.ItemArray
                            End If
                        Else
                            Dim newRow As DataRow = gridData.NewRow
                            newRow.ItemArray = errRow.ItemArray
                            ' Each new row goes to the top, so new error rows end up in reverse of
                            ' their order in ErrorData.
                            gridData.Rows.InsertAt(newRow, 0)
                        End If
                    Next
                    If errors.Count > 0 Then Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, errors.ToArray)}", False)
                    ' For example, with 3 error rows of which 1 could not be placed, 3 > 1 and the
                    ' error button becomes read-only; if all 3 were unplaced, the button is denied
                    ' because no error is on the grid.
                    If .Grid.ErrorData.Rows.Count > errors.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Denied
                    End If
                    ' Error rows that were placed back are still unsaved, so the grid stays dirty.
                    .Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Denied
                    .Grid.IsDirty = False
                End If

                ' Cleared so the next refresh does not apply the same errors again.
                .Grid.ErrorData = Nothing

                .Grid.RefreshGrid(gridData, Nothing)
                ' Applied after rebinding so the runtime Enabled setting and the error button's
                ' design permission take effect on the new rows.
                .Grid.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Rebuilds the filter lists; the values are reset only on first load, so later calls keep
        ''' the user's current selections.
        ''' </summary>
        Public Sub RefreshMainFilters()
            With _cfg.Fields
                ' Suppresses control events so that setting values in code does not trigger
                ' handlers; the Finally block restores events even when a load fails.
                Settings.WFSV.IsSuppressEvents = True
                Try

                If Not _cfg.IsInitialised Then

                    .ProductionListTypeIDFilterComboBox.SelectedValue = Nothing
                    .ClientIDFilterComboBox.SelectedValue = Nothing
                    .JobIDFilterComboBox.SelectedValue = Nothing
                    .IsUnconfirmedFilterCheckBox.IsChecked = False

                    .DateFromFilterDatePicker.Value = Nothing
                    .DateToFilterDatePicker.Value = Nothing
                End If

                FILTER_PANEL_DATA.ProductionListTypeID_CACHEITEM = RENNONOR.DataLayer.ProductionListType.Get
                If Not FILTER_PANEL_DATA.ProductionListTypeID_CACHEITEM.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductionListTypeID_CACHEITEM, False)
                .ProductionListTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductionListTypeID_CACHEITEM.Data, Silos.ProductionListType.Fields.PRODUCTIONLISTTYPEID, Silos.ProductionListType.Fields.PRODUCTIONLISTTYPENAME)

                FILTER_PANEL_DATA.ClientID_CACHEITEM = RENNONOR.DataLayer.Client_SimpleList.Get(False)
                If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM, False)
                .ClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data, Silos.Client_SimpleList.Fields.CLIENTID, Silos.Client_SimpleList.Fields.CLIENTNAME)

                ' On first load, unless the screen was opened with a spawn value, the list
                ' defaults to unconfirmed production lists only.
                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        .IsUnconfirmedFilterCheckBox.IsChecked = True
                    End If
                End If

                ' The job list depends on the selected client, so with no client chosen the job
                ' combo box is read-only and is not reloaded.
                If .ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.JobID_CACHEITEM = RENNONOR.DataLayer.Job_SimpleList.Get(.ClientIDFilterComboBox.SelectedValue, True)
                    If Not FILTER_PANEL_DATA.JobID_CACHEITEM.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.JobID_CACHEITEM, False)
                    .JobIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobID_CACHEITEM.Data, Silos.Job_SimpleList.Fields.JOBID, Silos.Job_SimpleList.Fields.JOBFULLNAME)
                    .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                Else
                    .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If

                Finally
                Settings.WFSV.IsSuppressEvents = False
                End Try

                ' Runs only when loading succeeded, after events are restored, so the filter
                ' button reflects the dates now in the pickers.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
                End If
            End With
        End Sub

        ''' <summary>
        ''' An empty date is valid. The filters fail only when a set date lies outside its own
        ''' picker's MinValue to MaxValue range.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            With _cfg.Fields
                If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then Return False
                If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then Return False
                If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then Return False
                If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then Return False
            End With

            Return True
        End Function

    End Class
End Namespace
