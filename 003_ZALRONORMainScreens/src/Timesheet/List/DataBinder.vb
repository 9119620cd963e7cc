Imports System.ComponentModel
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Controls
Imports ZALRONOR.Main.Screens.Timesheet.List.Fields


Namespace Timesheet.List

    ''' <summary>
    ''' Drives the timesheet list screen through the controls in _cfg.Fields. Refresh_Grid loads
    ''' rows for the current filters. Grid_Save writes deleted and changed rows and collects the
    ''' failures in Grid.ErrorData. The next Refresh_Grid merges those failed rows back into the
    ''' freshly loaded data so the user can see and correct them.
    ''' </summary>
    Public Class DataBinder

        ''' <summary>
        ''' Every control, the grid and the initialisation and spawn state are reached through this
        ''' configuration, so a DataBinder only works once _cfg.Fields is populated.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        ''' <summary>
        ''' Only stores the configuration; nothing is loaded until Refresh_Grid or
        ''' RefreshMainFilters is called.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

#Region "Grid_Data"
        ''' <summary>
        ''' Reloads the grid for the current filter values, re-applies rows that failed in the last
        ''' Grid_Save, then hands the table to the grid and applies permissions. Any data-layer
        ''' failure throws a ScreenDataException and leaves the grid as it was.
        ''' </summary>
        Public Sub Refresh_Grid()

            With _cfg.Fields

                RefreshGridCombos_Grid()

                RefreshGridCombos_Grid()

                ' Each filter value is passed straight from its control; a combo cleared by
                ' RefreshMainFilters passes Nothing.
                Grid_DATA.CacheItem = Helpers.RENNONOR.DataLayer.Timesheet.Get(.DateFromFilterDatePicker.Value,
                                                                            .DateToFilterDatePicker.Value,
                                                                            .ClientIDFilterComboBox.SelectedValue,
                                                                            .ItemTypeIDFilterComboBox.SelectedValue,
                                                                            .JobIDFilterComboBox.SelectedValue,
                                                                            .TeamMemberUIDFilterComboBox.SelectedValue)
                ' Throwing here happens before the grid, its error data or its permissions are
                ' changed, so the previous rows stay on screen.
                If Not Grid_DATA.CacheItem.Success Then _
                    Throw New Structures.ScreenDataException(Grid_DATA.CacheItem, False)

                ' This setting takes effect only when ApplyPermissionType runs at the end of this
                ' method.
                .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

                Dim data As DataTable = Grid_DATA.CacheItem.Data

                ' Adds the bookkeeping columns that Grid_Save reads (IsDeleted, HasChanged) and
                ' writes (ErrorFlag, ErrorText). With these defaults every freshly loaded row
                ' starts valid, not deleted, unchanged and without an error.
                With data.Columns
                    .Add(New DataColumn(Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    .Add(New DataColumn(Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Add(New DataColumn(Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Add(New DataColumn(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Add(New DataColumn(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                End With

                ' Update the grid with any failed rows
                If .Grid.ErrorData IsNot Nothing Then
                    ' Holds one message per failed row whose TimesheetID is no longer present in
                    ' the reloaded data.
                    Dim affectedRows As New List(Of String)

                    For Each faildRow As DataRow In .Grid.ErrorData.Rows
                        ' A null TimesheetID marks a failed insert, a row that never reached the
                        ' database.
                        Dim findById As Integer? = faildRow.Field(Of Integer?)(Grid_Columns.TimesheetID.ColumnName)
                        If findById IsNot Nothing Then
                            ' Looks for the reloaded row with the same TimesheetID. A reloaded row
                            ' with a null ID compares to Nothing, and Where treats that as no
                            ' match.
                            Dim matchRows = data.Rows.Cast(Of DataRow)().Where(Function(row) row.Field(Of Integer?)(Grid_Columns.TimesheetID.ColumnName) = findById).Select(Function(row) row)

                            If Not matchRows.Any Then
                                ' Builds the message from the ID and the error text that Grid_Save
                                ' stored on the failed row.
                                affectedRows.Add($"{Grid_Columns.TimesheetID.ColumnName}: {findById}" & vbCrLf & faildRow.Field(Of String)(Grid_Columns.COLUMN_ERRORTEXT.ColumnName))
                            Else
                                ' Replaces the reloaded row's values with the failed row's values.
                                ' This brings back the user's unsaved edits together with
                                ' ErrorFlag and ErrorText. The copy relies on both tables having
                                ' the same column order, which holds because Grid_Save clones
                                ' ErrorData from the grid's own table.
                                data.Rows(data.Rows.IndexOf(matchRows(0))).ItemArray = faildRow.ItemArray
                            End If
                        Else
                            ' A failed insert has no database row to match, so a new row is added
                            ' with the failed values and placed first in the grid.
                            Dim addRow As DataRow = data.NewRow
                            addRow.ItemArray = faildRow.ItemArray
                            data.Rows.InsertAt(addRow, 0)
                        End If
                    Next
                    ' Shows a single combined message instead of one message per lost row.
                    If affectedRows.Count > 0 Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, affectedRows.ToArray)}", False)
                    End If

                    ' Example: three failed rows, one of them missing after reload, gives 3 > 1.
                    ' The error button becomes ReadOnly and the grid stays dirty, so the next save
                    ' retries the two restored rows. If all three are missing, 3 > 3 is false, and
                    ' the button stays Visible with the grid clean.
                    If .Grid.ErrorData.Rows.Count > affectedRows.Count Then
                        Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                    Else : Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
                    End If
                    ' Inserting is blocked while failed rows are on show, and allowed again only
                    ' after a refresh with no error data.
                    .Grid.IsInsertable = False
                    .Grid.IsDirty = .Grid.ErrorData.Rows.Count > affectedRows.Count
                Else
                    ' Without failed rows the grid opens clean and insertable.
                    Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
                    .Grid.IsInsertable = True
                    .Grid.IsDirty = False
                End If

                ' Clearing the error data means each set of failures is merged only once.
                ' Grid_Save builds a new ErrorData on its next failure.
                .Grid.ErrorData = Nothing

                ' Populate grid with the new data
                .Grid.RefreshGrid(data, Nothing)

                ' Applies the runtime Editable type set above together with the error button's
                ' design type.
                .Grid.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Loads the four lookup lists used by the grid's combo columns, each into its Grid_DATA
        ''' item. A failure throws at once, so any lists loaded before it have already been applied
        ''' to the grid while the later ones have not.
        ''' </summary>
        Private Sub RefreshGridCombos_Grid()

            With _cfg.Fields
                Grid_DATA.TeamMemberUID_CACHEITEM = Helpers.RENNONOR.DataLayer.DBUser_List.Get()
                If Not Grid_DATA.TeamMemberUID_CACHEITEM.Success Then _
                    Throw New Structures.ScreenDataException(Grid_DATA.TeamMemberUID_CACHEITEM)

                .Grid.SetComboData(Grid_Columns.TeamMemberUID, Grid_DATA.TeamMemberUID_CACHEITEM?.Data)
                Grid_DATA.ClientID_CACHEITEM = Helpers.RENNONOR.DataLayer.Client_SimpleList.Get()
                If Not Grid_DATA.ClientID_CACHEITEM.Success Then _
                    Throw New Structures.ScreenDataException(Grid_DATA.ClientID_CACHEITEM)

                .Grid.SetComboData(Grid_Columns.ClientID, Grid_DATA.ClientID_CACHEITEM?.Data)
                Grid_DATA.JobID_CACHEITEM = Helpers.RENNONOR.DataLayer.Job_SimpleList.Get()
                If Not Grid_DATA.JobID_CACHEITEM.Success Then _
                    Throw New Structures.ScreenDataException(Grid_DATA.JobID_CACHEITEM)

                .Grid.SetComboData(Grid_Columns.JobID, Grid_DATA.JobID_CACHEITEM?.Data)
                Grid_DATA.ItemTypeID_CACHEITEM = Helpers.RENNONOR.DataLayer.ItemType.Get()
                If Not Grid_DATA.ItemTypeID_CACHEITEM.Success Then _
                    Throw New Structures.ScreenDataException(Grid_DATA.ItemTypeID_CACHEITEM)

                .Grid.SetComboData(Grid_Columns.ItemTypeID, Grid_DATA.ItemTypeID_CACHEITEM?.Data)
            End With
        End Sub

#End Region

        ''' <summary>
        ''' Refreshes all the filters. Cache time should be zero for single instance controls so
        ''' that they always refresh with up-to-date information.
        ''' </summary>
        Sub RefreshMainFilters()
            ' Fills the filter combos and, on first load, sets default filter values. It then
            ' decides whether the job filter and the filter button are usable.
            With _cfg.Fields
                ' Stops change handlers from firing on each programmatic change below; the Finally
                ' block turns events back on even when a load throws.
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                Try

                ' Filters are cleared only before the screen is initialised, so later calls keep
                ' the user's selections.
                If Not _cfg.IsInitialised Then
                    .TeamMemberUIDFilterComboBox.SelectedValue = Nothing
                    .ClientIDFilterComboBox.SelectedValue = Nothing
                    .JobIDFilterComboBox.SelectedValue = Nothing
                    .ItemTypeIDFilterComboBox.SelectedValue = Nothing

                    .DateFromFilterDatePicker.Value = Nothing
                    .DateToFilterDatePicker.Value = Nothing

                End If

                ' The filter lists are stored in FILTER_PANEL_DATA and called with different
                ' arguments than the grid combo lists, so the two sets of lists are kept apart.
                FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = Helpers.RENNONOR.DataLayer.DBUser_List.Get(Nothing, False, True, Nothing, False, False)
                If Not FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Success Then _
                    Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM, False)
                .TeamMemberUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Data,
                ZALRONOR.Common.DAL.Silos.DBUser_List.Fields.DBUSERID,
                ZALRONOR.Common.DAL.Silos.DBUser_List.Fields.DISPLAYNAME)
                FILTER_PANEL_DATA.ClientID_CACHEITEM = Helpers.RENNONOR.DataLayer.Client_SimpleList.Get(False)
                If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then _
                    Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM, False)
                .ClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data,
                ZALRONOR.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID,
                ZALRONOR.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)
                FILTER_PANEL_DATA.ItemTypeID_CACHEITEM = Helpers.RENNONOR.DataLayer.ItemType.Get(False)
                If Not FILTER_PANEL_DATA.ItemTypeID_CACHEITEM.Success Then _
                    Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ItemTypeID_CACHEITEM, False)
                .ItemTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ItemTypeID_CACHEITEM.Data,
                ZALRONOR.Common.DAL.Silos.ItemType.Fields.ITEMTYPEID,
                ZALRONOR.Common.DAL.Silos.ItemType.Fields.ITEMTYPENAME)

                ' Default dates apply only on first load. The start date becomes seven days before
                ' the system date, and the end date stays cleared.
                If Not _cfg.IsInitialised Then

                    ' When the screen was opened with a spawn call value, the default start date
                    ' is not set.
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then .DateFromFilterDatePicker.Value = Helpers.RENNONOR.SysDate.AddDays(-7)

                End If

                ' The job list depends on the chosen client. With no client the job filter is not
                ' reloaded and becomes read-only.
                If .ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.JobID_CACHEITEM = Helpers.RENNONOR.DataLayer.Job_SimpleList.Get(.ClientIDFilterComboBox.SelectedValue, True)
                    If Not FILTER_PANEL_DATA.JobID_CACHEITEM.Success Then _
                       Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.JobID_CACHEITEM, False)
                    .JobIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobID_CACHEITEM.Data,
                       ZALRONOR.Common.DAL.Silos.Job_SimpleList.Fields.JOBID,
                       ZALRONOR.Common.DAL.Silos.Job_SimpleList.Fields.JOBFULLNAME)
                    .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
                Else
                    .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                End If
                Finally
                ' Must run before the validity check below so that later user changes raise events
                ' again.
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                End Try

                ' Enables the filter button only when both dates lie within their pickers' ranges;
                ' otherwise the button is shown but not usable.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
                Else : .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
                End If
            End With
        End Sub

        ''' <summary>
        ''' Checks only that each date picker's value lies between its own MinValue and MaxValue;
        ''' combo selections are not checked. Used by RefreshMainFilters to enable the filter
        ''' button.
        ''' </summary>
        Function Filters_IsValid() As Boolean
            With _cfg.Fields
                If _cfg.Fields.DateFromFilterDatePicker.Value < _cfg.Fields.DateFromFilterDatePicker.MinValue Then Return False
                If _cfg.Fields.DateFromFilterDatePicker.Value > _cfg.Fields.DateFromFilterDatePicker.MaxValue Then Return False

                If _cfg.Fields.DateToFilterDatePicker.Value < _cfg.Fields.DateToFilterDatePicker.MinValue Then Return False
                If _cfg.Fields.DateToFilterDatePicker.Value > _cfg.Fields.DateToFilterDatePicker.MaxValue Then Return False

                Return True
            End With

        End Function
#Region "Report"
        ''' <summary>
        ''' Builds the Excel report from the current filter values. If the build raises a
        ''' CacheItemException, the report is cleared and the user's message is shown. Other
        ''' exceptions are passed on.
        ''' </summary>
        Sub ReportTab_BindReport()
            With _cfg.Fields
                Try
                    .Report_TabReport = New ZALRONOR.Common.Reports.Timesheet.Excel.Report(.TeamMemberUIDFilterComboBox.SelectedValue, .ClientIDFilterComboBox.SelectedValue, .JobIDFilterComboBox.SelectedValue, .ItemTypeIDFilterComboBox.SelectedValue, .DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value)
                Catch ex As Structures.CacheItemException
                    .Report_TabReport = Nothing
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                End Try
            End With
        End Sub

#End Region

#Region "Save Data"
        ''' <summary>
        ''' Returns false if trying to save and invalid, can only continue with other actions if result is true
        ''' </summary>
        Function Grid_Save() As Boolean
            ' The result comes from Grid.IsSuccess after this pass; when the grid is not dirty,
            ' nothing is sent to the data layer.
            Try
                With _cfg.Fields

                    If .Grid.IsDirty Then

                        ' Runs before the loops that add to SuccessCount and ErrorCount, so
                        ' IsSuccess can reflect this save.
                        .Grid.ResetCounts()

                        ' Deletes are sent first. A row marked both deleted and changed is only
                        ' deleted, because the save loop below skips rows whose IsDeleted is True.
                        For Each deletedRow As DataRow In (From deletedRowItem As DataRow In .Grid.Data
                                                                Where deletedRowItem.Field(Of Boolean?)(Grid_Columns.COLUMN_ISDELETED.ColumnName) = True
                                                                Select deletedRowItem)
                            ' Delete the row
                            Dim result = Helpers.RENNONOR.DataLayer.Timesheet.Delete(
                                deletedRow.Field(Of Integer?)(DAL.Silos.Timesheet.Fields.TIMESHEETID))

                            If Not result.Success Then
                                ' Validation failures are only shown on the row; any other failure
                                ' is also logged.
                                If result.IsNotValidation Then
                                    MainForm.LogScreenProcResultError(result)
                                End If
                                ' ErrorText and ErrorFlag are set on the row before it is
                                ' imported, so the copy in ErrorData carries the message that
                                ' Refresh_Grid shows again.
                                deletedRow.SetField(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                                deletedRow.SetField(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                                ' The first failure creates ErrorData as an empty copy of the grid
                                ' table's columns. Each failed row is then imported into it, so it
                                ' survives the reload that replaces the grid data.
                                If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                                .Grid.ErrorData.ImportRow(deletedRow)
                                .Grid.ErrorCount += 1
                            Else
                                .Grid.SuccessCount += 1
                            End If

                        Next

                        ' Selects rows edited or added by the user that are not marked for
                        ' deletion. IsDeleted defaults to False for loaded rows, so the <> True
                        ' test passes for them.
                        For Each changedRow As DataRow In (From changedRowItem As DataRow In .Grid.Data
                                                            Where changedRowItem.Field(Of Boolean?)(Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True _
                                                                AndAlso
                                                                changedRowItem.Field(Of Boolean?)(Grid_Columns.COLUMN_ISDELETED.ColumnName) <> True
                                                           Select changedRowItem)

                            ' This operation is executed for both updates and inserts. If the TimesheetID is null (new record) then new record will be inserted otherwise the existing record will be updated

                            Dim result = Helpers.RENNONOR.DataLayer.Timesheet.Save(
                                changedRow.Field(Of Integer?)(DAL.Silos.Timesheet.Fields.ITEMTYPEID),
                                changedRow.Field(Of Integer?)(DAL.Silos.Timesheet.Fields.JOBID),
                                changedRow.Field(Of String)(DAL.Silos.Timesheet.Fields.NOTES),
                                changedRow.Field(Of Integer?)(DAL.Silos.Timesheet.Fields.TEAMMEMBERUID),
                                changedRow.Field(Of Integer?)(DAL.Silos.Timesheet.Fields.TEAMROLEID),
                                changedRow.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMESHEETDATE),
                                changedRow.Field(Of Decimal?)(DAL.Silos.Timesheet.Fields.TIMESHEETHOURS),
                                changedRow.Field(Of Integer?)(DAL.Silos.Timesheet.Fields.TIMESHEETID))

                            ' Failure handling matches the delete loop, so a failed save also goes
                            ' into ErrorData for Refresh_Grid to merge back.
                            If Not result.Success Then
                                If result.IsNotValidation Then
                                    MainForm.LogScreenProcResultError(result)
                                End If
                                changedRow.SetField(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                                changedRow.SetField(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                                If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                                .Grid.ErrorData.ImportRow(changedRow)
                                .Grid.ErrorCount += 1
                            Else
                                .Grid.SuccessCount += 1
                            End If
                        Next

                    End If

                    ' The caller should continue with other actions only when this is True.
                    Return .Grid.IsSuccess
                End With
            Finally
            End Try

        End Function
#End Region
#Region "Buttons Clicks in the GRID"

#End Region

#Region "Execute SPROCs"

#End Region

    End Class
End Namespace
