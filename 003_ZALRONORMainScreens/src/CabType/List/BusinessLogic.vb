' Handles user actions on the cab type list grid: keyboard shortcuts, row deletion, error display,
' validation, saving and cancelling. Each edit passes through Grid_GridChanged, which stores a
' per-row validity flag and then calls Grid_RefreshControlPermissions. That method makes the main
' form modal while there are unsaved changes and enables Save only when Grid_IsValid finds no
' invalid rows. Save and Cancel both end in a configuration refresh after success, and a failed
' save reloads the grid and shows the error count. State is shared through the configuration's
' Fields, its DataBinder and its BusinessLogic instance.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Displays
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base.Filtering
Imports RalnoRo.WinForms.Controls.Grids

Namespace CabType.List

''' <summary>
''' Event handlers and validation for the cab type grid. All state is reached through the shared
''' configuration.
''' </summary>
Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' The shortcuts act only while the "Grid" tab is selected. F12 and F11 just move focus to Save
    ''' or Cancel. Alt+S and Alt+C also require Full permission on the button, and then focus it and
    ''' run its click handler through the configuration's BusinessLogic.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)

        With _cfg

            If e.KeyCode = Keys.F12 Then

                If .Fields.Tabs.SelectedTab = "Grid" Then _cfg.Fields.GridSaveButton.Select()

            ElseIf e.Alt And e.KeyCode = Keys.S Then

                If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                    If .Fields.Tabs.SelectedTab = "Grid" Then
                        .Fields.GridSaveButton.Select()
                        .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                    End If
                End If

            ElseIf e.KeyCode = Keys.F11 Then

                If .Fields.Tabs.SelectedTab = "Grid" Then _cfg.Fields.GridCancelButton.Select()

            ElseIf e.Alt And e.KeyCode = Keys.C Then

                If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                    If .Fields.Tabs.SelectedTab = "Grid" Then
                        .Fields.GridCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If

            End If

        End With

    End Sub

#Region "Grid"

    Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
        ' The grid data is reloaded when the configuration is not yet initialised, when the grid
        ' has unsaved edits, or when Grid_DATA reports it is not valid. Otherwise the loaded rows
        ' are kept.
        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then _cfg.DataBinder.Refresh_Grid()
    End Sub

    Public Sub Grid_GridChanged(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
        ' The row's validity is written into the ISVALID column so that Grid_IsValid can find
        ' invalid rows by querying the data. Permissions are then recomputed from the new state.
        If row IsNot Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
        Grid_RefreshControlPermissions(UserInteractionType.AmendingWithinTheGrid, _cfg.Fields.Grid.Name)
    End Sub

    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

        With _cfg.Fields
            Select Case buttonName
                Case "GRID_DELETEBUTTON"

                    ' An existing row that is not newly added but has no CabTypeID is refused with
                    ' a message, and the rest of the delete handling is skipped.
                    If Not .Grid.CurrentRow.IsAdded Then
                        If (.Grid.CurrentRow.Value(Fields.Grid_Columns.CabTypeID)) Is Nothing Then
                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                            Exit Sub
                        End If
                    End If

                    ' A row with no id, whether Nothing or DBNull, is removed from the grid
                    ' outright. A row that has an id instead has its deleted flag toggled, so a
                    ' second click restores it.
                    If .Grid.CurrentRow.Value(Fields.Grid_Columns.CabTypeID) Is Nothing OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.CabTypeID) Is DBNull.Value Then
                        .Grid.DeleteCurrentRow()
                    Else
                        .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                    End If
                    .Grid.RepaintCurrentRow()

                    ' Either branch counts as an edit: the grid is marked dirty, and the row is
                    ' revalidated so that Save and Cancel update.
                    .Grid.IsDirty = True
                    Grid_GridChanged(.Grid, .Grid.CurrentRow)

            End Select
        End With

    End Sub

    Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)
        With _cfg.Fields
            ' Reacts only to clicks on the error button column of a row whose error flag is set,
            ' and shows the stored error text or a fallback message.
            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) _
                AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
                If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)))
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved")
                End If
            End If

        End With

    End Sub

    Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        ' This Static local keeps its value across calls on this instance and starts as False. It
        ' lets the main form's modal state and window permissions change only when protection
        ' actually switches on or off.
        Static isProtected As Boolean

        With _cfg.Fields

            ' Protection is on while either the data binder or the grid has unsaved changes.
            Dim newProtection As Boolean = _cfg.DataBinder.IsDirty Or _cfg.Fields.Grid.IsDirty
            Dim setRowPerms As Boolean = True And Grid_IsValid()

            If newProtection <> isProtected Then
                isProtected = newProtection
                App.MainForm.IsModal = newProtection

                Dim nonActiveWindowsPermissionType As PermissionType = PermissionType.Full
                Dim activeWindowPermissionType As PermissionType = PermissionType.Full
                ' While protected, other windows and both menus become read-only and the active
                ' window is disabled, which keeps the user on this screen until changes are saved
                ' or cancelled.
                If newProtection Then
                    nonActiveWindowsPermissionType = PermissionType.ReadOnly
                    activeWindowPermissionType = PermissionType.Disabled
                End If
                App.MainForm.SetNonActiveWindows(nonActiveWindowsPermissionType, activeWindowPermissionType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = nonActiveWindowsPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = nonActiveWindowsPermissionType
            End If

            ' Save is enabled only when there are changes and every row is valid, while Cancel is
            ' enabled whenever there are changes. For example, a dirty grid with one row missing
            ' its name leaves Save disabled and Cancel enabled.
            If newProtection AndAlso setRowPerms Then
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Full
            Else
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            If newProtection Then
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Full
            Else
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            .Grid.ApplyPermissionType()
        End With

    End Sub

    Public Function Grid_IsValid() As Boolean

        With _cfg.Fields

            '' if the grid has no data or is disabled then we return true as there 
            '' are no invalid entries
            If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .Grid.Data Is Nothing Then Return True

            '// Get invalid rows

            Dim rs = (From row In .Grid.Data
                      Where (row.Field(Of Boolean?) _
                             (Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)) = False
                      Select row)

            ' Rows whose ISVALID value is null do not match the False comparison, so they are not
            ' counted as invalid. When no stored flag marks a row invalid but the dirty grid is on
            ' a new current row, that row is validated directly instead.
            If Not rs.Any AndAlso .Grid.IsDirty AndAlso .Grid.IsCurrentRowNew Then
                Return Grid_RowIsValid(.Grid.CurrentRow(True))
            Else
                Return Not rs.Any
            End If

        End With

    End Function

    Public Function Grid_RowIsValid(row As GridRow) As Boolean
        With _cfg.Fields

            ' Rows marked deleted always pass, so a row flagged for deletion never blocks Save.
            ' Otherwise only a CabTypeName of Nothing makes a row invalid.
            If CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then Return True
            If row.ValidationValue(Fields.Grid_Columns.CabTypeName) Is Nothing Then Return False

            Return True

        End With

    End Function

    Public Sub GridSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim ok As Boolean = True
        Dim success As Boolean = True
        Dim partialSuccess As Boolean = False

        With _cfg.Fields

            ' This guard repeats the permission check, so a direct call while Save is not fully
            ' enabled does nothing.
            If .GridSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Full Then Exit Sub

            If ok Then

                If success Then success = _cfg.DataBinder.Grid_Save()

                If .Grid.IsPartialSuccess Then partialSuccess = True

                If .Grid.HasError Then
                    ' The message is built from the grid's error count before any reload. For
                    ' example, an ErrorCount of 2 gives "2 record(s) could not be saved...".
                    .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                Else
                    .Grid.SaveErrorMessage = Nothing
                End If

            End If

            If ok And success Then

                ' After a successful save, the whole configuration is refreshed, which reloads the
                ' screen's data.
                _cfg.Refresh()

            ElseIf ok Then

                ' After a failed save, only the grid is reloaded, and the stored message is shown
                ' if the grid reports errors.
                _cfg.DataBinder.Refresh_Grid()

                If .Grid.HasError Then MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)

            End If

        End With

    End Sub

    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields
            ' Cancelling discards edits by refreshing the configuration, without asking for
            ' confirmation.
            _cfg.Refresh()
        End With

    End Sub

    Friend Sub Grid_Leave(sender As Object, e As EventArgs)
        With _cfg.Fields

            '// If the grid loses focus then delete any new row details if invalid
            '// so they can be lost if the screen is exited

            If .Grid.CurrentRow IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow AndAlso
                        Not Grid_RowIsValid(.Grid.CurrentRow(True)) Then .Grid.DeleteCurrentRow()
        End With
    End Sub

#End Region


End Class
End Namespace
