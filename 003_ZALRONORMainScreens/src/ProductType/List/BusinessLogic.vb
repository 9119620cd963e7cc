' Controls the product type list grid: keyboard shortcuts, row deletion, error display,
' validation, and the permissions of buttons, menus and other windows. Each edit goes through
' Grid_GridChanged, which stores a per-row validity flag from Grid_RowIsValid and then calls
' Grid_RefreshControlPermissions. That method treats the screen as modal while the grid or the
' data binder is dirty, and enables save only when Grid_IsValid also passes. Saving goes through
' the data binder and then reloads either the whole configuration or only the grid.
Imports RalnoRo
Imports ZALRONOR.Main.Screens.ProductType.List.Fields

Namespace ProductType.List
    Public Class BusinessLogic

        ' MEMBERS

        ' ReSharper disable once NotAccessedField.Local
        Private ReadOnly _cfg As Configuration

        ' CONSTRUCTION

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ' METHODS

#Region "Key Down Event"
        ''' <summary>
        ''' Keys act only while the Grid tab is selected. F12 and F11 just move focus to the save or
        ''' cancel button. Alt+S and Alt+C also run the matching handler, but only when that
        ''' button's current permission is Edit. F12 is tested first, so Alt+F12 behaves as plain
        ''' F12.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)

            With _cfg
                If e.KeyCode = Keys.F12 Then
                    If .Fields.Tabs.SelectedTab = "Grid" Then _cfg.Fields.GridSaveButton.Select()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' Save Shortcut Key
                    If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Edit Then
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            .Fields.GridSaveButton.Select()
                            ' The handler receives Nothing for both sender and arguments;
                            ' GridSaveButton_Click checks the permission again before saving.
                            .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                        End If
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    If .Fields.Tabs.SelectedTab = "Grid" Then _cfg.Fields.GridCancelButton.Select()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    ' Cancel Shortcut Key
                    If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Edit Then
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            .Fields.GridCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End If
            End With

        End Sub
#End Region


#Region "Overall Grid"

#Region "Grid Tabs"
        ''' <summary>
        ''' Initialises the grid if needed. It skips the reload when the configuration is
        ''' initialised, the grid has no unsaved edits and Grid_DATA reports valid; otherwise the
        ''' data binder reloads the grid.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)

            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then
                Return
            End If

            _cfg.DataBinder.Refresh_Grid()
        End Sub
#End Region

#Region " General Grid Events "
        ''' <summary>
        ''' When a row is given, its hidden validity column is rewritten from Grid_RowIsValid for
        ''' Grid_IsValid to read later. Permissions are refreshed even when row is Nothing.
        ''' </summary>
        Public Sub Grid_GridChanged(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

            If row Is Nothing = False Then _
                row.Value(Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)


            Grid_RefreshControlPermissions(WinForms.Constants.UserInteractionType.Discrete, _cfg.Fields.Grid.Name)

        End Sub

        ''' <summary>
        ''' Only the delete button is handled; any other button name does nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                Select Case buttonName

                    ' Grid Delete Button
                    Case "GRID_DELETEBUTTON"
                        ' A row that was not added on screen but has no ProductTypeID matches no
                        ' stored record, so the deletion is refused.
                        If .Grid.CurrentRow.IsAdded = False AndAlso .Grid.CurrentRow.Value(Grid_Columns.ProductTypeID) Is Nothing Then
                            WinForms.Helpers.MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                            Exit Sub
                        End If

                        ' Rows without an id are removed outright; rows with an id toggle their
                        ' deleted flag, so a second click restores them. For example, an added row
                        ' with id Nothing is removed, while a row with id 5 flips to deleted.
                        If .Grid.CurrentRow.Value(Grid_Columns.ProductTypeID) Is Nothing OrElse .Grid.CurrentRow.Value(Grid_Columns.ProductTypeID) Is DBNull.Value Then
                            _cfg.Fields.Grid.DeleteCurrentRow()
                        Else
                            .Grid.CurrentRow.Value(Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Grid_Columns.COLUMN_ISDELETED)
                        End If


                        ' Repainting shows the flag change. Marking the grid dirty then makes the
                        ' screen modal, and the Grid_GridChanged call below updates validity and
                        ' button permissions.
                        .Grid.RepaintCurrentRow()

                        .Grid.IsDirty = True

                        Grid_GridChanged(.Grid, .Grid.CurrentRow)

                End Select

            End With

        End Sub

        Friend Sub Grid_RowClick(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                ' Only clicks on the error button column of a row whose error flag is set do
                ' anything. An empty error text falls back to a generic message.
                If column.Equals(Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Grid_Columns.COLUMN_ERRORFLAG) Then
                    If row.Value(Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        WinForms.Helpers.MessageBoxHelper.ShowOK(row.Value(Grid_Columns.COLUMN_ERRORTEXT), False)
                    Else
                        WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If

            End With

        End Sub

#End Region

#Region "Grid Permissions"

#Region " Grid Permissions "
        ''' <summary>
        ''' Sets the permissions for all controls on this screen, so that the behaviour of the screen is as intended. (E.g ensures that the user
        ''' cannot save an invalid grid).
        ''' </summary>
        Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            Dim isInitialised As Boolean = True
            Dim runFormPerms As Boolean = True
            ' Static keeps the last modal state between calls on this instance. Because it starts
            ' False, menus and other windows change only when the screen first becomes dirty and
            ' again when it becomes clean.
            Static previousFormModalState As Boolean
            Dim modalPermissionType As WinForms.Security.PermissionType
            Dim nonModalPermissionType As WinForms.Security.PermissionType

            With _cfg.Fields

                Dim modal As Boolean = _cfg.DataBinder.IsDirty Or _cfg.Fields.Grid.IsDirty
                Dim gridIsValid As Boolean = isInitialised And Grid_IsValid()

                ' If form modal state has changed then change the enabled property of the screens menus
                If modal <> previousFormModalState Then
                    previousFormModalState = modal
                    WinForms.Base.App.MainForm.IsModal = modal
                    ' While modal, other windows drop to ReadOnly and the menus to Read; once
                    ' clean, both return to Edit.
                    If modal Then
                        modalPermissionType = WinForms.Security.PermissionType.Read
                        nonModalPermissionType = WinForms.Security.PermissionType.ReadOnly
                    Else
                        modalPermissionType = WinForms.Security.PermissionType.Edit
                        nonModalPermissionType = WinForms.Security.PermissionType.Edit
                    End If

                    WinForms.Base.App.MainForm.SetNonActiveWindows(modalPermissionType, nonModalPermissionType)

                    WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                End If

                ' Save needs unsaved changes and a valid grid, while cancel needs only unsaved
                ' changes. Unlike the menu block above, these run on every call.
                If modal AndAlso gridIsValid Then
                    .GridSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Edit
                Else
                    .GridSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.ReadOnly
                End If

                If modal Then
                    .GridCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Edit
                Else
                    .GridCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.ReadOnly
                End If

                .Grid.ApplyPermissionType()

            End With
        End Sub

        ''' <summary>
        ''' Is the grid valid?
        ''' </summary>
        Public Function Grid_IsValid() As Boolean
            With _cfg.Fields

                ' A read-only grid, or one with no data, counts as valid.
                If .Grid.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.ReadOnly OrElse .Grid.Data Is Nothing Then Return True

                ' Collects the rows whose validity flag, written by Grid_GridChanged, is False.
                Dim invalidRowList = From row As DataRow In .Grid.Data _
                                     Where Not row.Field(Of Boolean?)(Grid_Columns.COLUMN_ISVALID.ColumnName)

                Dim newBlankRows = From row In invalidRowList _
                                   Select row
                ' When no row is flagged False but the grid is dirty and the current row is new,
                ' that row is checked directly, so a new row without a ProductTypeName keeps save
                ' disabled.
                If newBlankRows.Any = False AndAlso .Grid.IsDirty AndAlso .Grid.IsCurrentRowNew Then
                    Return Grid_RowIsValid(.Grid.CurrentRow(True))
                End If

                Return newBlankRows.Any = False

            End With
        End Function

        ''' <summary>
        ''' Validates that the entry is valid.
        ''' </summary>
        Public Function Grid_RowIsValid(row As WinForms.Controls.Grids.GridRow) As Boolean
            With _cfg.Fields
                ' Rows marked deleted always pass, so a deleted row with a blank name does not
                ' block saving.
                If row.ValidationValue(Grid_Columns.COLUMN_ISDELETED) Then Return True

                ' Otherwise the only rule is that ProductTypeName is not Nothing.
                If row.ValidationValue(Grid_Columns.ProductTypeName) Is Nothing Then Return False
                Return True
            End With
        End Function

#End Region

#Region " Grid Handlers "

        Public Sub GridSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim runSave As Boolean = True

            With _cfg.Fields

                ' This check stops shortcut calls, which pass Nothing, from saving while the
                ' button is not editable.
                If .GridSaveButton.ControlPermissions.CurrentPermissionType <> WinForms.Security.PermissionType.Edit Then Exit Sub

                Dim saved As Boolean = True
                Dim refreshPerformed As Boolean = False

                If runSave Then

                    If saved Then
                        saved = _cfg.DataBinder.Grid_Save()
                    End If


                    If .Grid.IsPartialSuccess Then refreshPerformed = True

                    ' Update grid save error message
                    If .Grid.HasError Then
                        ' The message uses ErrorCount; for example, 2 failures give "2 record(s)
                        ' could not be saved...". A save with no errors clears it.
                        .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                    Else
                        .Grid.SaveErrorMessage = Nothing
                    End If
                End If


                If runSave And saved Then
                    ' A successful save refreshes the whole configuration. A failed one reloads
                    ' only the grid and shows the stored message while errors remain.
                    _cfg.Refresh()
                ElseIf runSave Then
                    _cfg.DataBinder.Refresh_Grid()

                    If .Grid.HasError Then
                        WinForms.Helpers.MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
                    End If
                End If

            End With

        End Sub

        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' Cancel asks for no confirmation; it calls the same _cfg.Refresh used after a
                ' successful save.
                _cfg.Refresh()
            End With
        End Sub

        Friend Sub Grid_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Leaving the grid drops the current new row rather than keeping it when that row
                ' is invalid.
                If .Grid.CurrentRow() IsNot Nothing AndAlso .Grid.CurrentRow().IsNewRow Then
                    If Not Grid_RowIsValid(.Grid.CurrentRow(True)) Then
                        .Grid.DeleteCurrentRow()
                    End If
                End If
            End With
        End Sub

#End Region

#End Region

#End Region

    End Class
End Namespace
