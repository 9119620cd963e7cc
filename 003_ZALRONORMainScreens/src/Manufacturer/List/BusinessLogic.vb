' Runs the Manufacturer list screen's grid editing: key shortcuts, loading rows, checking them,
' delete marking, saving and cancelling, and switching which controls are usable. All state comes
' through the shared Configuration, which reaches the grid, its buttons and the DataBinder that
' loads and saves rows. Each grid edit goes through Grid_GridChanged, which sets the row's valid
' flag and then calls Grid_RefreshControlPermissions. That method reads the dirty state and the
' result of Grid_IsValid to lock or release the rest of the main form and to enable Save and
' Cancel. Saving or cancelling ends in a Configuration refresh, which reloads the grid and re-runs
' the permission update.
Imports RalnoRo.WinForms.Base
Namespace Manufacturer.List
Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' F12 and F11 only move focus to Save or Cancel while the Grid tab is open. Alt+S and Alt+C
    ''' also run the handler, but only when that button's current permission is Permit.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
        With _cfg
            Select Case e.KeyCode
                Case Keys.F12
                    If .Fields.Tabs.SelectedTab = "Grid" Then
                        _cfg.Fields.GridSaveButton.Select()
                    End If
                Case Keys.S
                    If e.Alt And e.KeyCode = Keys.S _
                    AndAlso .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Permit _
                    AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
                        _cfg.Fields.GridSaveButton.Select()
                        ' GridSaveButton_Click checks the Save permission again, so a direct call
                        ' with Nothing arguments still cannot save while Save is disabled.
                        _cfg.BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                    End If

                Case Keys.F11
                    If .Fields.Tabs.SelectedTab = "Grid" Then
                        _cfg.Fields.GridCancelButton.Select()
                    End If
                Case Keys.C
                    If e.Alt And e.KeyCode = Keys.C _
                    AndAlso .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Permit _
                    AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
                        _cfg.Fields.GridCancelButton.Select()
                        ' Cancel discards edits by refreshing the whole screen, which reloads the
                        ' grid from the DataBinder.
                        _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Creates the grid on first use. Rows are reloaded only when needed: before the screen has
    ''' finished ShowScreen, when the grid holds unsaved edits, or when the Grid_DATA cache is not
    ''' valid.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not _cfg.Fields.Grid.IsInitialised Then
            _cfg.Fields.Grid.Initialise()
        End If
        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
            _cfg.DataBinder.Refresh_Grid()
        End If

    End Sub

    ''' <summary>
    ''' Stores the row's validity in its hidden ISVALID column, where Grid_IsValid looks for it,
    ''' before updating the permissions. A null row skips the flag but still updates the
    ''' permissions.
    ''' </summary>
    Public Sub Grid_GridChanged(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
        If row IsNot Nothing Then
            row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
        End If

        Me.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.DataChange, _cfg.Fields.Grid.Name)
    End Sub

    ''' <summary>
    ''' Acts on the grid's current row. A row with a ManufacturerID is not removed: clicking toggles
    ''' its ISDELETED flag, so a second click restores it. A row with no ID or DBNull is dropped at
    ''' once. A row that was not added and has a null ID is refused with a message.
    ''' </summary>
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

        With _cfg.Fields
            Select Case buttonName
                Case "GRID_DELETEBUTTON"
                    If Not .Grid.CurrentRow.IsAdded AndAlso .Grid.CurrentRow.Value(Fields.Grid_Columns.ManufacturerID) Is Nothing Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                        Exit Sub
                    End If
                    If .Grid.CurrentRow.Value(Fields.Grid_Columns.ManufacturerID) Is Nothing OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.ManufacturerID) Is DBNull.Value Then
                        .Grid.DeleteCurrentRow()
                    Else
                        .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                    End If
                    .Grid.RepaintCurrentRow()
                    ' Marks the grid dirty and re-runs the change handler, so Save and Cancel, and
                    ' the lock on the main form, follow the deletion.
                    .Grid.IsDirty() = True
                    Me.Grid_GridChanged(.Grid, .Grid.CurrentRow)
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Shows a row's stored save error, but only when the error-button column is clicked and that
    ''' row's error flag is set. An empty error text gives a fixed fallback message.
    ''' </summary>
    Friend Sub Grid_RowClick(ByVal sender As Object, _
                                    ByVal column As RalnoRo.WinForms.Controls.Grids.GridColumn, _
                                    ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

        With _cfg.Fields
            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then
                If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT))
                Else
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved")
                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' Holds the dirty state from the previous call, so the main form is locked or released only
    ''' when that state changes, not on every edit.
    ''' </summary>
    Private _lastGridState As Boolean
    Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

        Dim canSave As Boolean

        With _cfg.Fields
            ' Dirty if either the DataBinder or the grid reports unsaved changes.
            Dim isGridDirty As Boolean = _cfg.DataBinder.IsDirty() Or _cfg.Fields.Grid.IsDirty
            Dim isControlVisible As Boolean = True 'this is done automatically in new security code
            canSave = isControlVisible And Grid_IsValid()
            If isGridDirty <> _lastGridState Then
                _lastGridState = isGridDirty
                Dim permissionTypeOtherControls As RalnoRo.WinForms.Security.PermissionType
                Dim permissionTypeLeftMenu As RalnoRo.WinForms.Security.PermissionType
                ' While dirty, the main form is modal, other windows are set to Prevent and the
                ' left menu to Deny. The left and top menus also get Prevent, so the user cannot
                ' leave the screen until they save or cancel.
                If isGridDirty Then
                    App.MainForm.IsModal = True
                    permissionTypeOtherControls = RalnoRo.WinForms.Security.PermissionType.Prevent
                    permissionTypeLeftMenu = RalnoRo.WinForms.Security.PermissionType.Deny
                Else
                    App.MainForm.IsModal = False
                    permissionTypeOtherControls = RalnoRo.WinForms.Security.PermissionType.Permit
                    permissionTypeLeftMenu = RalnoRo.WinForms.Security.PermissionType.Permit
                End If
                App.MainForm.SetNonActiveWindows(permissionTypeOtherControls, permissionTypeLeftMenu)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permissionTypeOtherControls

                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permissionTypeOtherControls
            End If
            ' Save is enabled only when there are changes and every row passes Grid_IsValid.
            ' Cancel needs only changes.
            If isGridDirty = True AndAlso canSave Then
                .GridSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Permit
            Else
                .GridSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Deny
            End If

            If isGridDirty = True Then
                .GridCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Permit
            Else
                .GridCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Deny
            End If


            .Grid.ApplyPermissionType()
        End With
    End Sub

    ''' <summary>
    ''' A grid whose permission is Deny, or that has no data, counts as valid. Rows whose ISVALID
    ''' flag is exactly False are invalid. Rows with no flag are not counted, because a Nothing
    ''' comparison fails the Where test.
    ''' </summary>
    Public Function Grid_IsValid() As Boolean
        With _cfg.Fields
            If .Grid.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Deny OrElse .Grid.Data Is Nothing Then Return True
            Dim invalidRows = From row In .Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName) = Not True Select row

            ' If no row is flagged invalid but the grid is dirty and its current row is new, that
            ' row may not have been flagged yet. In that case the row is checked directly.
            Return If(Not invalidRows.Any AndAlso .Grid.IsDirty AndAlso .Grid.IsCurrentRowNew(), Grid_RowIsValid(.Grid.CurrentRow(True)), Not invalidRows.Any)
        End With
    End Function

    ''' <summary>
    ''' A row marked deleted always passes, because it will not be saved as data. Any other row
    ''' needs a ManufacturerName.
    ''' </summary>
    Public Function Grid_RowIsValid(ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean
        With _cfg.Fields
            If row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED) Then Return True
            If row.ValidationValue(Fields.Grid_Columns.ManufacturerName) Is Nothing Then Return False
            Return True
        End With
    End Function

    ''' <summary>
    ''' Saves only when Save is currently permitted. The save error message is rebuilt after each
    ''' save, for example "3 record(s) could not be saved..." when ErrorCount is 3, and cleared when
    ''' there is no error.
    ''' </summary>
    Public Sub GridSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim canRefreshGrid As Boolean = True
        Dim isSaveSuccess As Boolean = True
        Dim isPartialSuccess As Boolean = False
        With _cfg.Fields
            If .GridSaveButton.ControlPermissions.CurrentPermissionType <> RalnoRo.WinForms.Security.PermissionType.Permit Then Exit Sub
            If canRefreshGrid Then
                If isSaveSuccess Then
                    isSaveSuccess = _cfg.DataBinder.Grid_Save()
                End If
                If .Grid.IsPartialSuccess Then
                    isPartialSuccess = True
                End If
                If .Grid.HasError Then
                    .Grid.SaveErrorMessage() = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                Else
                    .Grid.SaveErrorMessage = Nothing
                End If
            End If

            ' After a successful save the whole screen refreshes. After a failed save only the
            ' grid reloads, then the stored message is shown when the grid reports an error.
            If canRefreshGrid And isSaveSuccess Then
                _cfg.Refresh()
            ElseIf canRefreshGrid Then
                _cfg.DataBinder.Refresh_Grid()
                If .Grid.HasError Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
                End If

            End If
        End With
    End Sub

    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            _cfg.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' When focus leaves the grid, a new row that fails Grid_RowIsValid, for example one with no
    ''' name yet, is removed so that it is never saved.
    ''' </summary>
    Friend Sub Grid_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            If .Grid.CurrentRow IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow AndAlso Not Grid_RowIsValid(.Grid.CurrentRow) Then
                .Grid.DeleteCurrentRow()
            End If
        End With
    End Sub

End Class
End Namespace
