' Holds the Item Types list screen's behaviour. It reacts to grid edits, button clicks and
' shortcut keys, keeps each row's validity flag current, and decides which controls the user may
' use while changes are unsaved. Controller wires the grid and button events here, and
' Configuration routes key presses and refreshes through it. Grid edits and screen refreshes end
' in Grid_RefreshControlPermissions, which reads the dirty flags of the DataBinder and the grid
' and pushes a modal state to the main form.
Imports App = RalnoRo.WinForms.Base.App
Imports Constants = RalnoRo.WinForms.Constants
Imports Grids = RalnoRo.WinForms.Controls.Grids
Imports Helpers = RalnoRo.WinForms.Helpers
Imports Security = RalnoRo.WinForms.Security

Namespace ItemType.List
Public Class BusinessLogic
    ''' <summary>
    ''' The owning screen configuration, through which every handler here reaches the controls, the
    ''' DataBinder and its peer objects.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Sub New(config As Configuration)
        _cfg = config
    End Sub
    ''' <summary>
    ''' F12 and F11 only move focus to the save or cancel button. Alt+S and Alt+C also run the save
    ''' or cancel handler, but only when that button's current permission is Edit, which
    ''' Grid_RefreshControlPermissions grants only while changes are pending. All four act only on
    ''' the Grid tab, and each recognised key exits without checking further keys.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        With _cfg
            If e.KeyCode = Keys.F12 Then
                If .Fields.Tabs.SelectedTab = "Grid" Then
                    _cfg.Fields.GridSaveButton.Select()
                End If
                Exit Sub
            ElseIf e.Alt And e.KeyCode = Keys.S Then
                If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
                    .Fields.GridSaveButton.Select()
                    .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                End If
                Exit Sub
            ElseIf e.KeyCode = Keys.F11 Then
                If .Fields.Tabs.SelectedTab = "Grid" Then
                    _cfg.Fields.GridCancelButton.Select()
                End If
                Exit Sub
            ElseIf e.Alt And e.KeyCode = Keys.C Then
                If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
                    .Fields.GridCancelButton.Select()
                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If
                Exit Sub
            End If
        End With
    End Sub

    ''' <summary>
    ''' Initialises the grid the first time it is needed, then reloads it unless the screen is
    ''' already initialised, the grid holds no edits and Grid_DATA reports valid. On the first
    ''' ShowScreen, Refresh runs before IsInitialised becomes True, so the grid is always loaded
    ''' then. Later, a dirty grid is always re-bound through DataBinder.Refresh_Grid.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
        If Not _cfg.Fields.Grid.IsInitialised Then
            _cfg.Fields.Grid.Initialise()
        End If
        If _cfg.IsInitialised = True AndAlso _cfg.Fields.Grid.IsDirty = False AndAlso Grid_DATA.IsValid Then Exit Sub
        _cfg.DataBinder.Refresh_Grid()
    End Sub

    Public Sub Grid_GridChanged(sender As Object, row As Grids.GridRow)
        If row IsNot Nothing Then
            ' Stores the row's validity in the ISVALID column so that Grid_IsValid can scan the
            ' whole data table without validating each row again.
            row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
        End If
        Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Edit, _cfg.Fields.Grid.Name)
    End Sub

    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As Grids.GridRow)
        With _cfg.Fields
            Select Case buttonName
                Case "GRID_DELETEBUTTON"
                    ' A row that was never added and has no ItemTypeID cannot be deleted, so the
                    ' user is told and nothing changes.
                    If .Grid.CurrentRow(False).IsAdded = False AndAlso .Grid.CurrentRow(False).Value(Fields.Grid_Columns.ItemTypeID) Is Nothing Then
                        Helpers.MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                        Exit Sub
                    End If
                    ' Rows without a database ID (Nothing or DBNull) are removed outright. Saved
                    ' rows only toggle their ISDELETED flag, so a second click on a saved row
                    ' undeletes it.
                    If .Grid.CurrentRow(False).Value(Fields.Grid_Columns.ItemTypeID) Is Nothing OrElse .Grid.CurrentRow(False).Value(Fields.Grid_Columns.ItemTypeID) Is DBNull.Value Then
                        .Grid.DeleteCurrentRow()
                    Else
                        .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                    End If
                    .Grid.RepaintCurrentRow()
                    ' Marks the grid dirty and re-runs validation so that the deletion counts as a
                    ' pending change. Grid_RowIsValid treats a deleted row as valid, so marking an
                    ' incomplete saved row deleted can make saving possible again.
                    .Grid.IsDirty = True
                    Grid_GridChanged(.Grid, .Grid.CurrentRow(False))
                ' The sort buttons reorder rows and then re-validate and refresh permissions, just
                ' as a row edit does.
                Case Fields.Grid_Columns.COLUMN_SORTORDERUPBUTTON.ColumnName
                    .Grid.SortUp()
                    Grid_GridChanged(sender, row)
                Case Fields.Grid_Columns.COLUMN_SORTORDERDOWNBUTTON.ColumnName
                    .Grid.SortDown()
                    Grid_GridChanged(sender, row)
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Only the error button column reacts, and only on rows whose error flag is set. It shows the
    ''' stored error text, or a fallback message when that text is empty.
    ''' </summary>
    Friend Sub Grid_RowClick(sender As Object, column As Grids.GridColumn, row As Grids.GridRow)
        With _cfg.Fields
            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
                If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    Helpers.MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)), False)
                Else
                    Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Remembers the last modal state pushed to the main form. It starts False, so the main form's
    ''' menus and windows are touched only when the pending-change state actually flips.
    ''' </summary>
    Dim _IsModal As Boolean

    Public Sub Grid_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
        Dim c_Edit_Viewable_Valid_Enabled As Boolean = True
        Dim isModal As Boolean
        Dim isValid As Boolean
        Dim modalControls As Security.PermissionType
        Dim nonModalControls As Security.PermissionType
        With _cfg.Fields
            ' The screen counts as modal when either the DataBinder or the grid has unsaved
            ' changes.
            isModal = _cfg.DataBinder.IsDirty Or _cfg.Fields.Grid.IsDirty
            isValid = c_Edit_Viewable_Valid_Enabled And Grid_IsValid()
            ' While modal, other windows drop to View and the left and top menus are disabled.
            ' Leaving modal restores Edit on both.
            If isModal <> _IsModal Then
                _IsModal = isModal
                App.MainForm.IsModal = isModal
                If isModal Then
                    modalControls = Security.PermissionType.Disabled
                    nonModalControls = Security.PermissionType.View
                Else
                    modalControls = Security.PermissionType.Edit
                    nonModalControls = Security.PermissionType.Edit
                End If
                App.MainForm.SetNonActiveWindows(modalControls, nonModalControls)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalControls
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalControls
            End If
            ' Save is usable only when there are pending changes and all of them validate, while
            ' cancel needs only pending changes. For example, if the grid is dirty and a row lacks
            ' an ItemTypeName, isModal is True but isValid is False, so only cancel stays
            ' editable.
            If (isModal AndAlso isValid) Then
                .GridSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
            Else
                .GridSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
            End If
            If isModal Then
                .GridCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
            Else
                .GridCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
            End If

            .Grid.ApplyPermissionType()
        End With
    End Sub

    ''' <summary>
    ''' A grid in View permission or without data needs no validation and counts as valid. Otherwise
    ''' any row whose ISVALID flag is False makes the grid fail.
    ''' </summary>
    Public Function Grid_IsValid() As Boolean
        With _cfg.Fields
            If .Grid.ControlPermissions.CurrentPermissionType = Security.PermissionType.View OrElse .Grid.Data Is Nothing Then Return True
            Dim invalidRows = From row In .Grid.Data Where Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName) Select row
            ' When no stored flag fails but a new current row is being edited, that row is
            ' validated directly, because its flag may not be written yet.
            If invalidRows.Any = False AndAlso .Grid.IsDirty AndAlso .Grid.IsCurrentRowNew Then Return Grid_RowIsValid(.Grid.CurrentRow(True))

            Return invalidRows.Any = False
        End With
    End Function

    ''' <summary>
    ''' A row marked deleted is valid whatever its contents; any other row needs an ItemTypeName.
    ''' </summary>
    Public Function Grid_RowIsValid(row As Grids.GridRow) As Boolean

        With _cfg.Fields
            If CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) = True Then Return True

            If row.ValidationValue(Fields.Grid_Columns.ItemTypeName) Is Nothing Then Return False

            Return True
        End With

    End Function


    ''' <summary>
    ''' Does nothing unless the save button currently has Edit permission, which also guards the
    ''' Alt+S path.
    ''' </summary>
    Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)
        Dim doSave As Boolean = True
        Dim doRefresh As Boolean = True
        Dim bol_PartialSave As Boolean = False

        With _cfg.Fields
            If .GridSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Edit Then
                Exit Sub
            End If
            If doSave Then
                If doRefresh Then
                    ' The result of Grid_Save decides the follow-up. True reloads the whole screen
                    ' through Configuration.Refresh, while False refreshes only the grid and shows
                    ' the error summary if any row failed.
                    doRefresh = _cfg.DataBinder.Grid_Save()
                End If
                If .Grid.IsPartialSuccess = True Then
                    bol_PartialSave = True
                End If
                If .Grid.HasError Then
                    ' For example, with ErrorCount 2 the message begins "2 record(s) could not be
                    ' saved" and points the user to the error icons that Grid_RowClick explains.
                    .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                Else
                    .Grid.SaveErrorMessage = Nothing
                End If
            End If

            If doSave = True And doRefresh = True Then
                _cfg.Refresh()
            ElseIf doSave = True Then
                _cfg.DataBinder.Refresh_Grid()
                If .Grid.HasError Then
                    Helpers.MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Cancelling is just a full screen refresh. RefreshGrids_GridTab skips its early exit because
    ''' the grid is still dirty, so the grid is re-bound.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.Refresh()
        End With
    End Sub

    Friend Sub Grid_Leave(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' Leaving the grid while the current row is invalid drops it if it is an unfinished
            ' new row, so a half-entered row never blocks saving.
            If .Grid.CurrentRow(False) IsNot Nothing AndAlso Not Grid_RowIsValid(.Grid.CurrentRow(False)) Then
                If .Grid.CurrentRow(False) IsNot Nothing Then
                    If .Grid.CurrentRow(False).IsNewRow Then
                        .Grid.DeleteCurrentRow()
                    End If
                End If
            End If
        End With
    End Sub

End Class
End Namespace
