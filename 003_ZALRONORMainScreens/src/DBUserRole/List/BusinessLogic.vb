' Runs the user-role list screen's grid: keyboard shortcuts, grid events, filter buttons,
' validation, switching the screen in and out of modal (editing) mode, and save and cancel. All
' state is shared through the Configuration given to the constructor (fields, data binder, spawn
' parameters, filter flag), and most actions end by calling its Refresh or the data binder's
' Refresh_Grid. Each grid edit goes through Grid_GridChanged, which rewrites the row's validity
' column and then calls Grid_RefreshControlPermissions, which enables save only while the grid is
' dirty and no row is flagged invalid. Saving runs the data binder's Grid_Save, then a security
' refresh procedure on partial success, then a full or grid-only refresh.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Framework
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports Constants = RalnoRo.WinForms.Constants
Imports Security = RalnoRo.WinForms.Security
Imports Grids = RalnoRo.WinForms.Controls.Grids

Namespace DBUserRole.List
Public Class BusinessLogic

    ''' <summary>
    ''' Screen configuration shared with the data binder and view; every method reaches fields,
    ''' dirty flags and refresh logic through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "Initialisation"

    Public Sub New(
      ByVal config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region "Public Logic"

    ''' <summary>
    ''' F12 and F11 only move focus to the save or cancel button; Alt+S and Alt+C also run the
    ''' handler, but only on the Grid tab with Execute permission. Each branch returns, so at most
    ''' one shortcut is handled per key press.
    ''' </summary>
    Public Sub KeyDown(
      ByVal e As KeyEventArgs)
        With _cfg
            If e.KeyCode = Keys.F12 Then
                If .Fields.Tabs.SelectedTab = "Grid" Then
                    _cfg.Fields.GridSaveButton.Select()
                End If
                Return
            ElseIf e.Alt And e.KeyCode = Keys.S Then
                If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Execute _
                      AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
                    .Fields.GridSaveButton.Select()
                    ' Sender and args are unused by the save handler, which re-checks the save
                    ' permission itself.
                    .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                End If
                Return
            ElseIf e.KeyCode = Keys.F11 Then
                If .Fields.Tabs.SelectedTab = "Grid" Then
                    _cfg.Fields.GridCancelButton.Select()
                End If
                Return
            ElseIf e.Alt And e.KeyCode = Keys.C Then
                If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Execute _
                      AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
                    .Fields.GridCancelButton.Select()
                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If
                Return
            End If
        End With
    End Sub

    ''' <summary>
    ''' The grid is initialised on first use. Data is reloaded only before the screen is
    ''' initialised, while the grid holds unsaved edits, or when the cached Grid_DATA is not valid;
    ''' otherwise the rows already shown are kept.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(
      ByVal sender As Object,
      ByVal e As EventArgs)
        If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
            _cfg.DataBinder.Refresh_Grid()
        End If
    End Sub

#Region "Events"

    Public Sub Grid_GridChanged(sender As Object, row As Grids.GridRow)
        ' The validity column must be written before permissions are refreshed, because
        ' Grid_IsValid reads that column to decide whether save is enabled. A null row skips this,
        ' but permissions are still refreshed.
        If Not row Is Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)

        '  refresh the control permissions accordingly
        Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Update, _cfg.Fields.Grid.Name)
    End Sub

    Public Sub Grid_CellEditorInitialised(
      sender As Object,
      column As Grids.GridColumn,
      row As Grids.GridRow)
        With _cfg.Fields

            ' Only unsaved rows (no UserRoleID) get the default, and an IsUserDefined value
            ' already set is never overwritten.
            If row.Value(Fields.Grid_Columns.UserRoleID) Is Nothing Then
                'load the foreign key default filters - OnCellEditInitialise
                If row.Value(Fields.Grid_Columns.IsUserDefined) Is Nothing Then
                    row.Value(Fields.Grid_Columns.IsUserDefined) = .IsUserDefinedFilter
                End If
            End If

        End With
    End Sub

    Public Sub Grid_ButtonClick(
      sender As Object,
      buttonName As String,
      row As Grids.GridRow)
        With _cfg.Fields
            ' Button names other than the two handled here do nothing.
            Select Case buttonName
                Case "GRID_VIEWDBUSERBUTTON"
                    ' A row not yet saved has no ID, so no user screen can be opened for it.
                    If row.Value(Fields.Grid_Columns.UserRoleID) Is Nothing Then Return
                    App.MainForm.OpenScreen(
                      GetType(DBUser.List.Configuration),
                      New DBUser.List.SpawnParameters() With {.UserRoleID = row.Value(Fields.Grid_Columns.UserRoleID)},
                      False
                    )
                ' Delete acts on the grid's current row, not on the row argument.
                Case "GRID_DELETEBUTTON"
                    'verify user intention to delete the current row
                    If .Grid.CurrentRow.IsAdded = False AndAlso .Grid.CurrentRow.Value(Fields.Grid_Columns.UserRoleID) Is Nothing Then
                        ' A row that is neither newly added nor carries an ID has nothing in the
                        ' database to delete.
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                        Return
                    End If

                    'be careful not to pass a line marked for deletion as an updated line
                    If .Grid.CurrentRow.Value(Fields.Grid_Columns.UserRoleID) Is Nothing _
                       OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.UserRoleID) Is DBNull.Value Then
                        'not yet saved means remove row
                        .Grid.DeleteCurrentRow()
                    Else
                        'mark row as deleted so user has the option to reverse the delete
                        .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                    End If

                    ' Repainting shows the deleted marker. IsDirty makes the screen modal and
                    ' makes RefreshGrids_GridTab reload the grid instead of keeping the edited
                    ' rows. The deleted flag toggles, so a second delete restores the row.
                    .Grid.RepaintCurrentRow()
                    .Grid.IsDirty = True
                    ' Revalidates the row; a row marked deleted always validates, so deleting an
                    ' invalid row can re-enable save.
                    Grid_GridChanged(.Grid, .Grid.CurrentRow)
            End Select
        End With
    End Sub

    Friend Sub Grid_RowClick(
      sender As Object,
      column As Grids.GridColumn,
      row As Grids.GridRow)
        With _cfg.Fields
            ' Only clicks on the error-button column of a row flagged in error show anything; an
            ' empty error text shows a fallback message.
            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then
                If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(CType(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT), String), False)
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                End If
            End If
        End With
    End Sub

    Friend Sub Grid_RowDoubleClick(
      sender As Object,
      row As Grids.GridRow)
        With _cfg.Fields
            ' Double-click behaves like the view-user button when that button has Execute
            ' permission, or Select permission while being neither a data action nor modal.
            If _
              Fields.Grid_Columns.ViewDBUserButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Execute _
              OrElse (Fields.Grid_Columns.ViewDBUserButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Select _
                AndAlso Not Fields.Grid_Columns.ViewDBUserButton.IsDataAction _
                AndAlso Not Fields.Grid_Columns.ViewDBUserButton.ControlPermissions.IsModal) _
            Then
                ' Passes the clicked row, so the ID comes from that row rather than the current
                ' row.
                Grid_ButtonClick(sender, "GRID_VIEWDBUSERBUTTON", row)
            End If
        End With
    End Sub

    Public Sub FilterButton_Click(
      sender As Object,
      e As EventArgs)
        With _cfg.Fields
            ' Drops the cached grid data, and the flag lets Refresh show the content panel once
            ' the filters are valid.
            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End With
    End Sub

    Public Sub ClearFilterButton_Click(
      sender As Object,
      e As EventArgs)
        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            ' Fresh spawn parameters discard any role passed in when the screen opened;
            ' IsFilterButtonClicked False keeps the content panel hidden after the refresh, even
            ' with valid filters.
            _cfg.SpawnParameters = New SpawnParameters()
            .IsUserDefinedFilter = True
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()
        End With
    End Sub

    Public Sub CollapseFilterButton_Click(
      sender As Object,
      e As EventArgs)
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        ' After collapsing, focus moves to the next tab stop after the first control of the
        ' content panel.
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
    End Sub

    Public Sub ExpandFilterButton_Click(
      sender As Object,
      e As EventArgs)
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()
    End Sub

#End Region

#Region "Control Permissions.."

    ''' <summary>
    ''' Last modal state applied; starts False. Menu and window permissions are only rewritten when
    ''' the computed state differs from it.
    ''' </summary>
    Dim _isModal As Boolean


    Public Sub Grid_RefreshControlPermissions(
      ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType,
      Optional ByVal gridName As String = Nothing)

        With _cfg.Fields
            'define the condition(s) when the form is deemed 'in use'
            Dim isModal As Boolean = _cfg.DataBinder.IsDirty Or _cfg.Fields.Grid.IsDirty

            'add other condition(s) when controls are not valid to save and therefore disabled
            Dim isEnabled As Boolean = True And Grid_IsValid()

            'only change the modal permissions when the modal state changes
            If Not isModal = _isModal Then
                _isModal = isModal
                App.MainForm.IsModal = isModal

                Dim modalPermissionType As Security.PermissionType,
                    normalPermissionType As Security.PermissionType
                ' Modal: menus and other windows drop to Select or Disabled, and filter buttons
                ' are disabled; not modal: all return to Execute.
                If isModal Then
                    modalPermissionType = Security.PermissionType.Select
                    normalPermissionType = Security.PermissionType.Disabled
                Else
                    modalPermissionType = Security.PermissionType.Execute
                    normalPermissionType = Security.PermissionType.Execute
                End If
                'set the fact we are 'modal' and therefore disable menus
                App.MainForm.SetNonActiveWindows(modalPermissionType, normalPermissionType)

                'the menus can only be used when not modal
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = normalPermissionType
                .FilterPanelClearButton.ControlPermissions.ModalPermissionType = normalPermissionType
                Fields.Grid_Columns.ViewDBUserButton.ControlPermissions.ModalPermissionType = modalPermissionType
            End If

            ' Save needs unsaved changes and a valid grid; cancel only needs unsaved changes. For
            ' example, a new row without a name gives modal True and valid False, so only cancel
            ' is usable.
            If _isModal AndAlso isEnabled Then
                _cfg.Fields.GridSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Execute
            Else
                _cfg.Fields.GridSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
            End If

            If _isModal Then
                _cfg.Fields.GridCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Execute
            Else
                _cfg.Fields.GridCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
            End If

            ' Pushes the permission types just set onto the grid's controls.
            _cfg.Fields.Grid.ApplyPermissionType()
        End With

    End Sub

    Public Function Grid_IsValid() As Boolean
        'in view mode always valid
        With _cfg.Fields
            ' A disabled grid or one without data counts as valid.
            If .Grid.ControlPermissions.CurrentPermissionType = Security.PermissionType.Disabled _
                OrElse .Grid.Data Is Nothing Then
                Return True
            Else
                'rows flagged as not valid
                Dim invalidRows = From row In .Grid.Data
                                  Where Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)
                                  Select row

                'a new row being edited is validated on its own
                If Not invalidRows.Any() AndAlso .Grid.IsDirty AndAlso .Grid.IsCurrentRowNew Then
                    ' With no flagged rows, a new row still being edited is validated directly,
                    ' since its flag may not be set yet.
                    Return Grid_RowIsValid(.Grid.CurrentRow(True))
                Else
                    Return Not invalidRows.Any()
                End If
            End If

        End With

    End Function

    Public Function Grid_RowIsValid(
      ByVal row As Grids.GridRow) As Boolean
        With _cfg.Fields

            '  in the case we are deleting a row always set to valid no matter what
            If CType(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED), Boolean) Then
                Return True
            ElseIf row.ValidationValue(Fields.Grid_Columns.UserRoleName) Is Nothing Then
                'the role name is required
                Return False
            Else
                Return True
            End If
        End With
    End Function

#End Region

#Region "Save.."

    Public Sub GridSaveButton_Click(
      ByVal sender As Object,
      ByVal e As EventArgs)
        ' All three flags start in their default state; only the save result and the grid's
        ' partial-success flag change them.
        Dim IS_ALLOWED_TO_UPDATE_GRID As Boolean = True,
            IS_GRID_SUCCESSFUL As Boolean = True,
            IS_PARTIAL_SUCCESS As Boolean = False

        With _cfg.Fields
            ' Keyboard shortcuts call this directly, so the Execute permission is checked here as
            ' well.
            If Not .GridSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Execute _
              Then Return

            If IS_ALLOWED_TO_UPDATE_GRID Then
                If IS_GRID_SUCCESSFUL Then IS_GRID_SUCCESSFUL = _cfg.DataBinder.Grid_Save()
                If .Grid.IsPartialSuccess Then IS_PARTIAL_SUCCESS = True

                'Report any errors
                If .Grid.HasError Then
                    ' For example, an ErrorCount of 2 gives "2 record(s) could not be saved. …".
                    .Grid.SaveErrorMessage = String.Format(
                      "{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.",
                      .Grid.ErrorCount
                    )
                Else
                    .Grid.SaveErrorMessage = Nothing
                End If
            End If

            ' On partial success the security refresh runs and its message is shown; its return
            ' value is not used here.
            If IS_PARTIAL_SUCCESS Then _cfg.BusinessLogic.Grid_PostSave()

            'Refresh the screen
            If IS_ALLOWED_TO_UPDATE_GRID And IS_GRID_SUCCESSFUL Then
                ' A full save refreshes the whole screen; otherwise only the grid is reloaded,
                ' filters stay as they are, and the error summary is shown.
                _cfg.Refresh()
            Else
                'minimalist refresh
                If IS_ALLOWED_TO_UPDATE_GRID Then
                    _cfg.DataBinder.Refresh_Grid()

                    If .Grid.HasError Then MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
                End If
            End If
        End With
    End Sub

    Public Sub CancelButton_Click(
      ByVal sender As Object,
      ByVal e As EventArgs)
        With _cfg.Fields
            ' Discards edits through Refresh: the grid is dirty while modal, so
            ' RefreshGrids_GridTab reloads it from the data source.
            _cfg.Refresh()
        End With
    End Sub

#End Region

#Region "Leave events"

    Friend Sub Grid_Leave(
      sender As Object,
      e As EventArgs)
        With _cfg.Fields
            If .Grid.CurrentRow IsNot Nothing Then
                'remove an invalid new row when leaving the grid
                If .Grid.CurrentRow.IsNewRow AndAlso Not Grid_RowIsValid(.Grid.CurrentRow(True)) Then .Grid.DeleteCurrentRow()
            End If
        End With
    End Sub

#End Region

#Region "xWorkings.."

    Friend Function Grid_PostSave() As Boolean
        With _cfg.Fields
            Dim IS_GRID_SUCCESSFUL As Boolean = True,
                PROC_RESULT As ProcResult
            ' Runs the role security refresh procedure after grid rows were saved.
            PROC_RESULT = Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_Refresh.Execute()

            If Not PROC_RESULT.Success Then
                IS_GRID_SUCCESSFUL = False
                ' Only failures that are not validation errors are logged; the user message is
                ' shown for any failure.
                If PROC_RESULT.IsNotValidation Then MainForm.LogScreenProcResultError(PROC_RESULT)
                MessageBoxHelper.ShowOK(PROC_RESULT.UserErrorMessage, False)
            End If

            If IS_GRID_SUCCESSFUL Then MessageBoxHelper.ShowOK("The User Role(s) have been saved successfully. Please allow up to 2 minutes for the changes to be applied", False)
            Return IS_GRID_SUCCESSFUL
        End With
    End Function

#End Region

#End Region

End Class
End Namespace
