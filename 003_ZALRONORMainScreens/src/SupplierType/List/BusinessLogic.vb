#Region "Imports"

Imports System.Windows.Forms

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Grids


#End Region

Namespace SupplierType.List

Public Class BusinessLogic

#Region "BusinessLogic Members"

    ' *** These are the main configuration variables. They should be passed in to the 
    ' *** class constructor and accessed as protected properties via the read-only _cfg object.
    Private ReadOnly _cfg As Configuration

#End Region

#Region "BusinessLogic Methods"

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub



    ''' <summary>
    ''' Apply special shortcut keys for this screen
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)

        With _cfg

            ' F12 only moves focus to the Save button on the grid tab and does not save. Alt+S
            ' below both selects and saves.
            If e.KeyCode = Keys.F12 Then
                If .Fields.Tabs.SelectedTab = Fields.Tabs_Tab.Grid Then
                    _cfg.Fields.GridSaveButton.Select()
                End If

            ElseIf e.Alt = True And e.KeyCode = Keys.S Then
                ' Alt+S saves only while the Save button is ReadWrite, the same rule
                ' Grid_RefreshControlPermissions applies to a click. The handler is called with
                ' Nothing for sender and e, which it never reads.
                If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                    If .Fields.Tabs.SelectedTab = Fields.Tabs_Tab.Grid Then
                        .Fields.GridSaveButton.Select()
                        .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                    End If
                End If

            ElseIf e.KeyCode = Keys.F11 Then
                If .Fields.Tabs.SelectedTab = Fields.Tabs_Tab.Grid Then
                    _cfg.Fields.GridCancelButton.Select()
                End If

            ElseIf e.Alt = True And e.KeyCode = Keys.C Then
                ' Alt+C cancels only while the Cancel button is ReadWrite, which is only while
                ' changes are pending.
                If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                    If .Fields.Tabs.SelectedTab = Fields.Tabs_Tab.Grid Then
                        .Fields.GridCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End If

        End With

    End Sub

#Region "Grid"

    Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
        ' DESCRIPTION: Grid tab first/main

        If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
        ' The reload is skipped only when the screen is initialised, the grid is not dirty and the
        ' cached data is valid. A dirty grid always reloads, and Cancel depends on that.
        If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then Exit Sub

        _cfg.DataBinder.Refresh_Grid()
    End Sub

#Region "Grid Methods"

    Public Sub Grid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
        ' DESCRIPTION: Grid row has changed (inc add-row)
        '  * setting ISVALID value to a static value for each row. This is to keep the permissions stable during validation changes

        If row IsNot Nothing Then
            ' The validity result is stored in the row so Grid_IsValid can query every row from
            ' the data. A row is only re-checked when it changes.
            row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
        End If
        ' This runs after every row change so the Save button follows the current validity.
        Grid_RefreshControlPermissions(UserInteractionType.ModalControlChanged, _cfg.Fields.Grid.Name)
    End Sub

    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        'DESCRIPTION: A grid button in a grid column has been clicked

        With _cfg.Fields

            Select Case buttonName
                Case Fields.Grid_Buttons.GRID_DELETEBUTTON

                    ' Check if its a new row that has been added.
                    If .Grid.CurrentRow.IsAdded Then
                        ' Checking that the row is in the database and is not just a 'new' row.
                    ElseIf .Grid.CurrentRow.Value(Fields.Grid_Columns.SupplierTypeID) Is Nothing Then
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                        Exit Sub
                    End If

                    ' A row with no SupplierTypeID has no database record, so it is removed
                    ' outright. A saved row instead has its deleted flag toggled, so a second
                    ' click undoes the mark.
                    If .Grid.CurrentRow.Value(Fields.Grid_Columns.SupplierTypeID) Is Nothing OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.SupplierTypeID) Is DBNull.Value Then
                        .Grid.DeleteCurrentRow()
                    Else
                        .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                    End If

                    .Grid.RepaintCurrentRow()
                    ' Marking the grid dirty makes the screen modal and enables Cancel, even when
                    ' a new row was just removed.
                    .Grid.IsDirty = True
                    ' The row's validity is recomputed because a row marked deleted counts as
                    ' valid. CurrentRow may be Nothing after a removal, which Grid_GridChanged
                    ' allows.
                    Grid_GridChanged(.Grid, .Grid.CurrentRow)

            End Select

        End With

    End Sub

    Friend Sub Grid_RowClick(ByVal sender As Object, column As GridColumn, row As GridRow)
        ' Description: Called when a grid row has been clicked

        With _cfg.Fields
            ' The message box only appears for a click on the error button column of a row whose
            ' error flag is set.
            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) = True Then
                If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)))
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved")
                End If
            End If

        End With

    End Sub

    Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, ByVal Optional gridName As String = Nothing)
        ' Description: Refresh the permission type of all controls/panels on the screen

        Static prevIsModal As Boolean
        Dim isEnabled As Boolean = True

        With _cfg.Fields

            ' Apply the actual ModalPermissionType's and IsModal property...
            Dim isModal As Boolean = _cfg.DataBinder.IsDirty Or _cfg.Fields.Grid.IsDirty
            Dim isSaveEnabled As Boolean = isEnabled And Grid_IsValid()

            If isModal <> prevIsModal Then
                prevIsModal = isModal

                ' Set the MainForm to the modal IsModal etc...
                App.MainForm.IsModal = isModal

                ' Determine the permissions for the modal panels...
                Dim pagePermissionType, subPagePermissionType As PermissionType
                ' While modal, the other pages are read-only and their sub-pages get no access, so
                ' the user must save or cancel first.
                If isModal Then
                    pagePermissionType = PermissionType.Read
                    subPagePermissionType = PermissionType.NoAccess
                Else
                    pagePermissionType = PermissionType.ReadWrite
                    subPagePermissionType = PermissionType.ReadWrite
                End If

                ' Set the other page panels that are not visible to their correct modal permission types
                App.MainForm.SetNonActiveWindows(pagePermissionType, subPagePermissionType)

                ' Set the TopMenu and LeftMenu box's to the modal permission...
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = pagePermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = pagePermissionType
            End If


            ' Save needs pending changes and a valid grid. Cancel needs only pending changes.
            If Not isModal OrElse isSaveEnabled = False Then
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
            Else
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
            End If

            If Not isModal Then
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
            Else
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
            End If

            ' Refresh them controls
            .Grid.ApplyPermissionType()
        End With

    End Sub

    Public Function Grid_IsValid() As Boolean
        ' Description: whether or not the grid is valid, based on a number of things
        '- grid control and tab permission = noaccess
        '- any rows in cache are invalid
        '+- the grid is empty or has unsaved rows

        With _cfg.Fields
            ' A grid the user cannot access, or one with no data, never blocks saving.
            If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.NoAccess OrElse .Grid.Data Is Nothing Then
                Return True
            End If

            Dim invalidRows = From row In .Grid.Data.AsEnumerable() Where Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName) Select row
            ' With no stored invalid rows, a new row being edited may not have its flag set yet,
            ' so it is validated directly.
            If Not invalidRows.Any AndAlso .Grid.IsDirty AndAlso .Grid.IsCurrentRowNew Then
                Return Grid_RowIsValid(.Grid.CurrentRow(True))
            Else
                ' Check that not any blank rows which are invalid
                Return Not invalidRows.Any
            End If
        End With

    End Function

    Public Function Grid_RowIsValid(ByVal row As GridRow) As Boolean

        With _cfg.Fields
            ' Automatically valid cases

            If CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) = True Then Return True
            ' A supplier type name is required.
            If row.ValidationValue(Fields.Grid_Columns.SupplierTypeName) Is Nothing Then Return False

        End With

        Return True
    End Function

#End Region

#Region "Grid Buttons and Events"

    Public Sub GridSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        '  DESCRIPTION: Click the Grid save button  
        '  NOTES: The updating and inserting is all done through one command here

        Dim isValidate As Boolean = True
        Dim isSaved As Boolean = True

        Dim hasPartialSuccess As Boolean = False

        With _cfg.Fields
            ' Clicks and Alt+S both reach this method, so it does nothing unless Save is currently
            ' ReadWrite.
            If .GridSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.ReadWrite Then Exit Sub


            ' Save and restart screen if successful...
            If isValidate = True Then
                ' Saving the grid 
                If isSaved Then isSaved = _cfg.DataBinder.Grid_Save()

                If .Grid.IsPartialSuccess Then hasPartialSuccess = True
                If .Grid.HasError Then
                    ' For example, an ErrorCount of 2 gives "2 record(s) could not be saved...".
                    .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                Else
                    .Grid.SaveErrorMessage = Nothing
                End If
            End If

            ' A full save refreshes the whole screen. A failed save only reloads the grid and then
            ' shows the error count.
            If isValidate And isSaved Then
                _cfg.Refresh()
            ElseIf isValidate Then
                _cfg.DataBinder.Refresh_Grid()

                If .Grid.HasError Then
                    MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
                End If
            End If
        End With

    End Sub

    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        'DESCRIPTION: Cancel all changes
        With _cfg.Fields
            ' Changes are discarded by Refresh: a dirty grid fails the early exit in
            ' RefreshGrids_GridTab and is reloaded.
            _cfg.Refresh()
        End With
    End Sub

#End Region

    Friend Sub Grid_Leave(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Leaving the grid drops the current new row when that row is invalid, so a
            ' half-entered new row does not keep Save disabled.
            If .Grid.CurrentRow IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow AndAlso Not Grid_RowIsValid(.Grid.CurrentRow(True)) Then
                .Grid.DeleteCurrentRow()
            End If
        End With
    End Sub

#End Region

#End Region

End Class

End Namespace
