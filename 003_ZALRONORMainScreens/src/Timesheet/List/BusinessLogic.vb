' Handles user actions on a list screen of timesheet rows: filter-panel controls, an editable grid
' with Save and Cancel, keyboard shortcuts and tab switches. Every handler works through the
' shared Configuration held in _cfg. It reads controls from its Fields, loads and saves through
' its DataBinder, and reloads the screen with its Refresh. A filter change drops the cached grid
' data and, once the screen is initialised, hides the content until the filter is applied again. A
' grid edit recomputes a per-row validity flag and then calls Grid_RefreshControlPermissions,
' which locks the rest of the application while unsaved changes exist and enables Save only when
' every row is valid.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Screens
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Extensions
Imports System.Windows.Forms

Namespace Timesheet.List
Public Class BusinessLogic

    ''' <summary>
    ''' Screen configuration used by every handler, assigned once in the constructor. It supplies
    ''' the controls, the data binder, the custom-method hooks and the screen state flags such as
    ''' IsInitialised and IsFilterButtonClicked.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Any tab switch triggers a full Refresh of the screen configuration.
    ''' </summary>
    Friend Sub TabChanged(sender As Object, e As EventArgs)
        _cfg.Refresh()
    End Sub

    ''' <summary>
    ''' F12 and F11 only move focus to Save or Cancel, while Alt+S and Alt+C also run the click
    ''' logic. All four act only when the Grid tab is selected. The Alt forms also require the
    ''' button to be Editable, so a shortcut cannot do what the locked button would refuse. The
    ''' comparison binds tighter than And, so Alt+S matches only when Alt is held and the key is S.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        With _cfg

            If e.KeyCode = Keys.F12 Then

                If .Fields.Tabs.SelectedTab = "Grid" Then
                    _cfg.Fields.GridSaveButton.Select()
                End If

            ElseIf e.Alt And e.KeyCode = Keys.S Then

                If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                    If .Fields.Tabs.SelectedTab = "Grid" Then

                        .Fields.GridSaveButton.Select()
                        .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)

                    End If
                End If

            ElseIf e.KeyCode = Keys.F11 Then

                If .Fields.Tabs.SelectedTab = "Grid" Then
                    _cfg.Fields.GridCancelButton.Select()
                End If


            ElseIf e.Alt And e.KeyCode = Keys.C Then

                If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                    If .Fields.Tabs.SelectedTab = "Grid" Then
                        .Fields.GridCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If

            ElseIf e.KeyCode = Keys.F4 Then

                ' A zero-width filter column means the panel is collapsed, so F4 highlights the
                ' button that would expand it; otherwise it highlights the collapse button.
                If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                    _cfg.Fields.FilterPanelExpandButton.Highlight()
                Else
                    _cfg.Fields.FilterPanelCollapseButton.Highlight()
                End If


            ElseIf e.Alt And e.KeyCode = Keys.F Then

                ' Alt+F applies the filters only while the Filter button is Editable, which the
                ' filter change handlers set from Filters_IsValid.
                If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                    .Fields.FilterPanelFilterButton.Select()
                    .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                End If


            ElseIf e.Alt And e.KeyCode = Keys.L Then

                ' Alt+L checks the Clear button's permission before clearing.
                If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                    .Fields.FilterPanelClearButton.Select()
                    .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                End If

            End If

        End With
    End Sub


    ''' <summary>
    ''' The grid control is initialised once, on first use, before any data is bound. Data is
    ''' reloaded when the screen has not finished initialising, when the grid holds edits, or when
    ''' Grid_DATA is not valid.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

        If Not _cfg.Fields.Grid.IsInitialised Then
            _cfg.Fields.Grid.Initialise()
        End If

        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
            _cfg.DataBinder.Refresh_Grid()
        End If

    End Sub

    ''' <summary>
    ''' Called after any change to a row. It stores the row's validity in the COLUMN_ISVALID column,
    ''' which Grid_IsValid later scans, then refreshes Save, Cancel and the modal lock. A Nothing
    ''' row skips the flag update and only refreshes permissions.
    ''' </summary>
    Public Sub Grid_GridChanged(sender As Object, row As GridRow)

        If Not row Is Nothing Then
            row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
        End If

        Grid_RefreshControlPermissions(UserInteractionType.Control, _cfg.Fields.Grid.Name)

    End Sub

    ''' <summary>
    ''' Changing ClientID clears JobID, because the job list is fetched per client, and re-enters
    ''' this method for the JobID column so the JobID hook also runs. For a client change the order
    ''' is: the row is revalidated, JobID is set to Nothing, the recursive call revalidates and runs
    ''' the JobID hook, the row is revalidated again, and finally the hook runs for ClientID.
    ''' </summary>
    Public Sub Grid_CellValueChanged(sender As Object, column As GridColumn, row As GridRow)

        With _cfg.Fields

            Grid_GridChanged(sender, row)

            Select Case column.ColumnName
                Case Fields.Grid_Columns.ClientID.ColumnName
                    row.Value(Fields.Grid_Columns.JobID) = Nothing
                    Grid_CellValueChanged(sender, Fields.Grid_Columns.JobID, row)
                    Grid_GridChanged(sender, row)

            End Select

            ' The hook's result is kept on the configuration, and any user error message is shown.
            ' An exception from the hook is only logged, so editing carries on.
            Try

                _cfg.CustomMethodResult = _cfg.CustomMethods.Grid_CellValueChanged(sender, row, column)
                If _cfg.CustomMethodResult.HasUserErrorMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage, False)
                End If

            Catch ex As Exception
                MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Timesheet\Timesheet.List\BusinessLogic.vb", "Grid_CellValueChanged")
            End Try

        End With

    End Sub

    ''' <summary>
    ''' Loads the drop-down list for a combo cell just before it is edited. Team member, client and
    ''' item type lists are loaded only for rows with no TimesheetID; other rows keep the editor's
    ''' existing list.
    ''' </summary>
    Public Sub Grid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)

        With _cfg.Fields

            Select Case column.ColumnName

                Case Fields.Grid_Columns.TeamMemberUID.ColumnName
                    If row.Value(Fields.Grid_Columns.TimesheetID) Is Nothing Then
                        Dim ci = DataLayer.DBUser_List.Get(Nothing, True, True, Nothing, False, False)
                        ' A failed load is thrown as ScreenDataException. This method has no
                        ' handler for it, so it reaches whoever raised the editor event.
                        If Not ci.Success Then
                            Throw New ScreenDataException(ci, False)
                        End If
                        .Grid.RebindCombo(ci.Data)
                    End If

                Case Fields.Grid_Columns.ClientID.ColumnName
                    If row.Value(Fields.Grid_Columns.TimesheetID) Is Nothing Then
                        Dim ci = DataLayer.Client_SimpleList.Get(True)
                        If Not ci.Success Then
                            Throw New ScreenDataException(ci, False)
                        End If
                        .Grid.RebindCombo(ci.Data)
                    End If

                ' The job list depends on the row's current ClientID, so it is fetched for that
                ' client on every edit. With no client, the combo is bound to Nothing and offers
                ' no jobs.
                Case Fields.Grid_Columns.JobID.ColumnName
                    If Not row.Value(Fields.Grid_Columns.ClientID) Is Nothing Then
                        Dim ci = DataLayer.Job_SimpleList.Get(row.Value(Fields.Grid_Columns.ClientID), True)
                        If Not ci.Success Then
                            Throw New ScreenDataException(ci, False)
                        End If
                        .Grid.RebindCombo(ci.Data)
                    Else
                        .Grid.RebindCombo(Nothing)
                    End If

                Case Fields.Grid_Columns.ItemTypeID.ColumnName
                    If row.Value(Fields.Grid_Columns.TimesheetID) Is Nothing Then
                        Dim ci = DataLayer.ItemType.Get(True)
                        If Not ci.Success Then
                            Throw New ScreenDataException(ci, False)
                        End If
                        .Grid.RebindCombo(ci.Data)
                    End If

            End Select

        End With

    End Sub

    ''' <summary>
    ''' A row with no TimesheetID that was not added in this grid gets a message instead. An added
    ''' row whose TimesheetID is Nothing or DBNull is removed outright, since nothing exists in the
    ''' database. A row with an ID has COLUMN_ISDELETED toggled, so a second click undoes the
    ''' deletion before Save.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        With _cfg.Fields
            Select Case buttonName

                Case "GRID_DELETEBUTTON"

                    If Not .Grid.CurrentRow(False).IsAdded AndAlso .Grid.CurrentRow(False).Value(Fields.Grid_Columns.TimesheetID) Is Nothing Then
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                        Exit Sub
                    Else
                        If .Grid.CurrentRow(False).Value(Fields.Grid_Columns.TimesheetID) Is Nothing OrElse .Grid.CurrentRow(False).Value(Fields.Grid_Columns.TimesheetID) Is DBNull.Value Then
                            .Grid.DeleteCurrentRow()
                        Else
                            .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                        End If
                    End If
                    ' In every deleting branch the grid is marked dirty, which through
                    ' Grid_GridChanged enables Cancel and applies the modal lock. The row passed
                    ' is whichever row is current after the change.
                    .Grid.RepaintCurrentRow()
                    .Grid.IsDirty = True

                    Grid_GridChanged(.Grid, .Grid.CurrentRow(False))

            End Select
        End With
    End Sub

    ''' <summary>
    ''' Clicking the error button column of a row carrying an error flag shows that row's stored
    ''' error text, or a fallback message when the text is empty.
    ''' </summary>
    Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)
        With _cfg.Fields
            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then
                If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)), False)
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Drops the cached grid data and marks the filters as applied before the refresh, so the
    ''' reload reads data for the current filter values.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Resets every filter: the spawn parameters are replaced, all combos are emptied, Date From is
    ''' set to seven days before RENNONOR.SysDate and Date To is left open. Unlike
    ''' FilterButton_Click, IsFilterButtonClicked is set back to False before the refresh.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            _cfg.SpawnParameters = New SpawnParameters
            .TeamMemberUIDFilterComboBox.SelectedValue = Nothing
            .ClientIDFilterComboBox.SelectedValue = Nothing
            .JobIDFilterComboBox.SelectedValue = Nothing
            .ItemTypeIDFilterComboBox.SelectedValue = Nothing
            .DateFromFilterDatePicker.Value = ZALRONOR.Common.Helpers.RENNONOR.SysDate.AddDays(-7)
            .DateToFilterDatePicker.Value = Nothing

            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' After collapsing, focus moves on from the first control of the content panel, so the
    ''' keyboard user does not stay on a hidden filter.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls.Item(0), True)
    End Sub

    ''' <summary>
    ''' Expanding the panel puts focus on the first filter control.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()
    End Sub


    ''' <summary>
    ''' Every filter change handler follows the same pattern. The Filter button is enabled only
    ''' while Filters_IsValid holds, and the cached grid data is dropped. Once the screen is
    ''' initialised, the content panel is hidden and the filter is marked as not applied, so the
    ''' grid is not shown against filters it was not loaded with. The IsInitialised check keeps this
    ''' from hiding content while the screen sets its first values.
    ''' </summary>
    Public Sub TeamMemberUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NotEditable
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With
        Catch sdex As ScreenDataException
            ' A ScreenDataException keeps its own error type and messages. Any other exception is
            ' recorded as ScreenUnhandledError with its stack trace. The Finally block then
            ' reports a critical error whenever the abort flag is set.
            _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Timesheet\Timesheet.List\BusinessLogic.vb", "TeamMemberUIDFilterComboBox_SelectedValueChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Besides the common steps, the job filter selection is reset, because the job list belongs to
    ''' the chosen client.
    ''' </summary>
    Public Sub ClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NotEditable
                End If

                .JobIDFilterComboBox.SelectedValue = Nothing

                ' With no client, the job combo is emptied and disabled. Otherwise the client's
                ' jobs are loaded into FILTER_PANEL_DATA.JobID_CACHEITEM and bound with JOBID as
                ' value and JOBFULLNAME as text.
                If .ClientIDFilterComboBox.SelectedValue Is Nothing Then
                    .JobIDFilterComboBox.Clear()
                    .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                Else
                    FILTER_PANEL_DATA.JobID_CACHEITEM = DataLayer.Job_SimpleList.Get(.ClientIDFilterComboBox.SelectedValue, True)
                    If Not FILTER_PANEL_DATA.JobID_CACHEITEM.Success Then
                        Throw New ScreenDataException(FILTER_PANEL_DATA.JobID_CACHEITEM, False)
                    End If
                    ' Events are suppressed while the job combo is filled, so loading its items
                    ' does not run the job filter handler.
                    WFSV.IsSuppressEvents = True
                    .JobIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobID_CACHEITEM.Data, Job_SimpleList.Fields.JOBID, Job_SimpleList.Fields.JOBFULLNAME)
                    WFSV.IsSuppressEvents = False
                    .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With
        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Timesheet\Timesheet.List\BusinessLogic.vb", "ClientIDFilterComboBox_SelectedValueChanged")
        End Try
    End Sub
    Public Sub JobIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NotEditable
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With
        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Timesheet\Timesheet.List\BusinessLogic.vb", "JobIDFilterComboBox_SelectedValueChanged")
        End Try
    End Sub
    Public Sub ItemTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NotEditable
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With
        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Timesheet\Timesheet.List\BusinessLogic.vb", "ItemTypeIDFilterComboBox_SelectedValueChanged")
        End Try
    End Sub
    Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NotEditable
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With
        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Timesheet\Timesheet.List\BusinessLogic.vb", "DateFromFilterDatePicker_ValueChanged")
        End Try
    End Sub
    Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NotEditable
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With
        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Timesheet\Timesheet.List\BusinessLogic.vb", "DateToFilterDatePicker_ValueChanged")
        End Try
    End Sub
    ''' <summary>
    ''' When focus leaves Date From, a value outside the picker's MinValue to MaxValue range is
    ''' reported with that limit in dd/MM/yyyy form and then cleared.
    ''' </summary>
    Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
        With _cfg.Fields
            If .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
                MessageBoxHelper.ShowOK(String.Format("* Date From is before the minimum date ({0:dd/MM/yyyy})", .DateFromFilterDatePicker.MinValue), False)
                .DateFromFilterDatePicker.Value = Nothing
            End If
            If .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
                MessageBoxHelper.ShowOK(String.Format("* Date From is after the maximum date ({0:dd/MM/yyyy})", .DateFromFilterDatePicker.MaxValue), False)
                .DateFromFilterDatePicker.Value = Nothing
            End If
        End With
    End Sub
    ''' <summary>
    ''' The same range check applies to Date To.
    ''' </summary>
    Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
        With _cfg.Fields
            If .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
                MessageBoxHelper.ShowOK(String.Format("* Date To is before the minimum date ({0:dd/MM/yyyy})", .DateToFilterDatePicker.MinValue), False)
                .DateToFilterDatePicker.Value = Nothing
            End If
            If .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
                MessageBoxHelper.ShowOK(String.Format("* Date To is after the maximum date ({0:dd/MM/yyyy})", .DateToFilterDatePicker.MaxValue), False)
                .DateToFilterDatePicker.Value = Nothing
            End If
        End With
    End Sub
    ''' <summary>
    ''' The Static isModal keeps the lock state this instance last applied, so the global block runs
    ''' only when the dirty state changes. Becoming dirty disables other windows, both menus, the
    ''' Report tab and all filter inputs, and makes Filter and Clear NotEditable. Becoming clean
    ''' makes all of them Editable again. Because isModal starts as False, a first call with a clean
    ''' grid changes nothing there.
    ''' </summary>
    Public Sub Grid_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        Static isModal As Boolean
        Dim nonModalPermissionType, modalPermissionType As PermissionType

        With _cfg.Fields

            Dim gridIsDirty As Boolean = _cfg.DataBinder.IsDirty Or _cfg.Fields.Grid.IsDirty
            Dim gridIsValid As Boolean = (True And Grid_IsValid)
            If gridIsDirty <> isModal Then

                isModal = gridIsDirty
                App.MainForm.IsModal = isModal

                If isModal Then
                    nonModalPermissionType = PermissionType.Disabled
                    modalPermissionType = PermissionType.NotEditable
                Else
                    nonModalPermissionType = PermissionType.Editable
                    modalPermissionType = PermissionType.Editable
                End If

                Call App.MainForm.SetNonActiveWindows(nonModalPermissionType, modalPermissionType)

                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = nonModalPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = nonModalPermissionType

                Call SetScreenTabModalPermissionType("Grid", nonModalPermissionType)

                .TeamMemberUIDFilterComboBox.ControlPermissions.ModalPermissionType = nonModalPermissionType
                .ClientIDFilterComboBox.ControlPermissions.ModalPermissionType = nonModalPermissionType
                .JobIDFilterComboBox.ControlPermissions.ModalPermissionType = nonModalPermissionType
                .ItemTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = nonModalPermissionType
                .DateFromFilterDatePicker.ControlPermissions.ModalPermissionType = nonModalPermissionType
                .DateToFilterDatePicker.ControlPermissions.ModalPermissionType = nonModalPermissionType

                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = modalPermissionType
                .FilterPanelClearButton.ControlPermissions.ModalPermissionType = modalPermissionType

            End If

            ' Save needs both changes and every row valid, while Cancel needs only changes. These
            ' lines run on every call, because validity can change while the dirty state stays the
            ' same.
            If gridIsDirty AndAlso gridIsValid Then
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
            Else
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NotEditable
            End If
            If gridIsDirty Then
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
            Else
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.NotEditable
            End If

            .Grid.ApplyPermissionType()

        End With

    End Sub
    ''' <summary>
    ''' Gives every screen tab except the named one the given modal permission; passing "Grid"
    ''' leaves the grid tab usable while the Report tab is locked.
    ''' </summary>
    Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As PermissionType)

        With _cfg.Fields

            If excludeScreenTab <> "Grid" Then
                .GridTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "Report" Then
                .ReportTab.ControlPermissions.ModalPermissionType = permissionType
            End If

        End With

    End Sub
    ''' <summary>
    ''' A NotEditable grid, or one with no data, counts as valid. Otherwise any row whose stored
    ''' COLUMN_ISVALID is False makes the grid invalid. A row with a null flag is not counted, since
    ''' a Where condition of Nothing leaves the row out.
    ''' </summary>
    Public Function Grid_IsValid() As Boolean

        With _cfg.Fields

            If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.NotEditable OrElse .Grid.Data Is Nothing Then Return True

            Dim rowQuery = From row As DataRow In .Grid.Data _
                        Where Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName) _
                        Select row

            ' When no stored flag is False but a new current row is being edited, that row is
            ' checked directly, since its flag may not have been written yet.
            If Not rowQuery.Any AndAlso .Grid.IsDirty AndAlso .Grid.IsCurrentRowNew Then
                Return Me.Grid_RowIsValid(.Grid.CurrentRow(True))
            Else
                Return Not rowQuery.Any
            End If

        End With

    End Function
    ''' <summary>
    ''' A row marked deleted is always valid, so a deletion is never blocked by missing values.
    ''' Otherwise date, team member, client, job and hours must all be present, and hours must not
    ''' be negative: 0 passes and -0.5 fails.
    ''' </summary>
    Public Function Grid_RowIsValid(row As GridRow) As Boolean

        With _cfg.Fields

            If row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED) Then Return True

                If row.ValidationValue(Fields.Grid_Columns.TimesheetDate) Is Nothing Then
                    Return False
                ElseIf row.ValidationValue(Fields.Grid_Columns.TeamMemberUID) Is Nothing Then
                    Return False
                ElseIf row.ValidationValue(Fields.Grid_Columns.ClientID) Is Nothing Then
                    Return False
                ElseIf row.ValidationValue(Fields.Grid_Columns.JobID) Is Nothing Then
                    Return False
                ElseIf row.ValidationValue(Fields.Grid_Columns.TimesheetHours) Is Nothing Then
                    Return False
                ElseIf row.ValidationValue(Fields.Grid_Columns.TimesheetHours) < 0 Then
                    Return False
                Else
                    Return True
                End If

        End With

    End Function
    ''' <summary>
    ''' Saves only while the Save button is Editable, so Alt+S and direct calls obey the same rule
    ''' as the button. Grid_Save reports success. Failed rows leave an error count on the grid; for
    ''' example, 3 failures give a message starting "3 record(s) could not be saved".
    ''' </summary>
    Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)
        Dim refresh As Boolean = True
        Dim saveGrid As Boolean = True
        Dim isPartialSave As Boolean = False

        With _cfg.Fields

            If Not .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then Exit Sub

            If refresh Then

                If saveGrid Then
                    saveGrid = _cfg.DataBinder.Grid_Save()
                End If

                If .Grid.IsPartialSuccess Then
                    isPartialSave = True
                End If

                If .Grid.HasError Then
                    .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                Else
                    .Grid.SaveErrorMessage = Nothing
                End If

            End If

            ' A successful save reloads the whole screen. Otherwise only the grid is reloaded, and
            ' the error message is shown if errors remain.
            If refresh And saveGrid Then
                _cfg.Refresh()
            Else
                If refresh Then
                    _cfg.DataBinder.Refresh_Grid()
                    If .Grid.HasError Then
                        MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
                    End If
                End If
            End If

        End With
    End Sub
    ''' <summary>
    ''' Cancel relies on a full Refresh of the configuration to replace the edited grid data.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' When focus leaves the grid on a new row that fails Grid_RowIsValid, that row is deleted, so
    ''' an abandoned partial entry does not stay in the grid.
    ''' </summary>
    Friend Sub Grid_Leave(sender As Object, e As EventArgs)
        With _cfg.Fields
            If Not .Grid.CurrentRow(False) Is Nothing AndAlso .Grid.CurrentRow(False).IsNewRow AndAlso Not Me.Grid_RowIsValid(.Grid.CurrentRow(True)) Then
                .Grid.DeleteCurrentRow()
            End If
        End With
    End Sub

End Class
End Namespace
