Imports Entities = ZALRONOR.Common

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants


Namespace DimensionType.List

Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Holds the last modality applied, so the main form and other windows are only updated when it
    ''' changes.
    ''' </summary>
    Private _isModal As Boolean


    Public Sub New(config As Configuration)
        _cfg = config
    End Sub


    Public Sub KeyDown(e As KeyEventArgs)

        With _cfg
            ' F12 and F11 only move focus to Save or Cancel. Alt+S and Alt+C also run the action,
            ' but only on the Grid tab and when the button currently allows Edit.
            If e.KeyCode = Keys.F12 Then

                If .Fields.Tabs.SelectedTab = "Grid" Then
                    _cfg.Fields.GridSaveButton.Select()
                End If

            ElseIf e.Alt And e.KeyCode = Keys.S Then

                If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit AndAlso
                            .Fields.Tabs.SelectedTab = "Grid" Then
                    .Fields.GridSaveButton.Select()
                    ' The handler is called directly with Nothing arguments. GridSaveButton_Click
                    ' re-checks the Edit permission itself.
                    .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                End If

            ElseIf e.KeyCode = Keys.F11 Then

                If .Fields.Tabs.SelectedTab = "Grid" Then
                    _cfg.Fields.GridCancelButton.Select()
                End If

            ElseIf e.Alt And e.KeyCode = Keys.C Then

                If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit AndAlso
                            .Fields.Tabs.SelectedTab = "Grid" Then
                    .Fields.GridCancelButton.Select()
                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If

            End If

        End With

    End Sub


    ''' <summary>
    ''' RefreshGrids for the Grid tab - this tosses away all existing data in the 
    ''' grid, and retrieves the latest from the database.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

        ' The grid is initialised once, before its state is read below.
        If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

        ' Only need to reload the grid data if it is new, if the grid is dirty,
        ' or if the temp table record is older than that grid filter.
        If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then
            Exit Sub
        End If

        ' throw away existing data and rebind
        _cfg.DataBinder.Refresh_Grid()

    End Sub

    Public Sub Grid_GridChanged(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)


        ' The validity flag is stored on the row so Grid_IsValid can scan the table without
        ' revalidating each row. Permissions are then refreshed so Save follows the result.
        If row IsNot Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
        Grid_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.Grid.Name)
    End Sub

    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

        Dim screenFields As Fields = _cfg.Fields


        Select Case buttonName

            Case "GRID_DELETEBUTTON"

                ' A row that is not newly added but has no DimensionTypeID cannot be deleted.
                If Not screenFields.Grid.CurrentRow(False).IsAdded AndAlso screenFields.Grid.CurrentRow(False).Value(Fields.Grid_Columns.DimensionTypeID) Is Nothing Then
                    MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                    Exit Sub
                ElseIf screenFields.Grid.CurrentRow(False).Value(Fields.Grid_Columns.DimensionTypeID) Is Nothing OrElse screenFields.Grid.CurrentRow(False).Value(Fields.Grid_Columns.DimensionTypeID) Is DBNull.Value Then
                    screenFields.Grid.DeleteCurrentRow()
                Else
                    ' Pressing the button again on a flagged row clears the flag, undoing the
                    ' mark.
                    screenFields.Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not screenFields.Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                End If

                screenFields.Grid.RepaintCurrentRow()
                ' Marking the grid dirty makes the screen modal on the permission refresh that
                ' follows, so Save or Cancel is then needed.
                screenFields.Grid.IsDirty = True

                ' A Nothing row is skipped by Grid_GridChanged, so after a removal only
                ' permissions are refreshed.
                Grid_GridChanged(screenFields.Grid, screenFields.Grid.CurrentRow(False))

        End Select


    End Sub

    Friend Sub Grid_RowClick(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)

        Dim screenFields As Fields = _cfg.Fields

        'If the row clicked is for the COLUMN_ERRORBUTTON column
        If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
            ' The error icon only reacts on rows flagged in error. An empty message still gets a
            ' generic notice.
            If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)), False)
            Else
                MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Refresh the control permissions depending on whether newly added or edited data
    ''' exists within the panels.
    ''' </summary>
    Public Sub Grid_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        ' Detect and rebuild current modal state.

        Dim screenFields As Fields = _cfg.Fields

        ' The screen counts as modal while either the binder or the grid holds unsaved changes.
        ' Either flag alone is enough.
        Dim isModal As Boolean = _cfg.DataBinder.IsDirty Or _cfg.Fields.Grid.IsDirty
        Dim isValid = Grid_IsValid()


        ' If we have changed screen modality, update as appropriate.
        If isModal <> _isModal Then

            ' Only a change of modality touches the main form, so repeated grid edits do not reset
            ' other windows each time.
            _isModal = isModal
            RalnoRo.WinForms.Base.App.MainForm.IsModal = isModal

            ' Initialise the desired modality of other screens.
            Dim modalType As PermissionType
            Dim notModalType As PermissionType

            If isModal Then

                ' When modal, other screens should be blocked from GOING modal,
                ' but must NOT be blocked from EXITING their modal state. This
                ' second constraint will be taken care of when those windows exit
                ' their modal state - i.e. when the current screen is saved or cancelled. 

                modalType = PermissionType.DisabledFromBecomingModal
                ' Other windows stay readable but locked while this screen has pending changes.
                ' Setting both back to Edit releases them after a save or cancel.
                notModalType = PermissionType.ReadOnlyExceptModal
            Else

                ' If current screen modality is changing to non-modal, then 
                ' restore other screens to their original state too.
                modalType = PermissionType.Edit
                notModalType = PermissionType.Edit
            End If


            ' Set the ModalPermissionType of all other windows
            ' (Forms mimic the PermissionType of Tabs etc so it's enough just to programmatically SelectTab
            '  A tab that's been disabled via PermissionType 'should' ignore user input.)
            RalnoRo.WinForms.Base.App.MainForm.SetNonActiveWindows(modalType, notModalType)

            ' The menus take the same modalType as other windows, so navigation follows the same
            ' rule while changes are pending.
            RalnoRo.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalType
            RalnoRo.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalType

        End If

        ' Save
        If isModal AndAlso isValid Then
            ' Save is enabled only when there are changes and every row passes validation. Cancel
            ' below needs only pending changes.
            screenFields.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit 'will help to eliminate edit screen issues
        Else
            screenFields.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnlyExceptModal
        End If

        ' Cancel
        If isModal Then
            screenFields.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
        Else
            screenFields.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnlyExceptModal
        End If

        screenFields.Grid.ApplyPermissionType()

    End Sub

    Public Function Grid_IsValid() As Boolean

        Dim screenFields As Fields = _cfg.Fields

        ' A read-only grid, or one without data, cannot hold invalid edits, so it counts as valid.
        If screenFields.Grid.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnlyExceptModal OrElse screenFields.Grid.Data Is Nothing Then
            Return True
        End If

        Dim dt As Data.DataTable = screenFields.Grid.Data

        ' Rows whose nullable ISVALID flag is still Nothing are not counted as invalid.
        Dim invalidRows = From row As DataRow In dt
            Where Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)
            Select row

        ' When no stored flag fails but a new row is in progress on a dirty grid, the current row
        ' is validated directly, because its flag may not be set yet.
        If Not invalidRows.Any AndAlso screenFields.Grid.IsDirty AndAlso screenFields.Grid.IsCurrentRowNew Then
            Return Grid_RowIsValid(screenFields.Grid.CurrentRow(True))
        Else
            Return Not invalidRows.Any
        End If
    End Function

    ''' <summary>
    ''' Rows marked for deletion always pass. Otherwise the only required field checked is
    ''' DimensionTypeName.
    ''' </summary>
    Public Function Grid_RowIsValid(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean

        Dim screenFields As Fields = _cfg.Fields

        'Can not easily use Grid_column.IsMandatory as all columns are likely to be mandatory - all need to be filled.
        If CType(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED), Boolean) Then Return True
        If row.ValidationValue(Fields.Grid_Columns.DimensionTypeName) Is Nothing Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Copies the grid data for save
    ''' </summary>
    Public Sub GridSaveButton_Click(sender As System.Object, e As System.EventArgs)

        Dim processGrid As Boolean = True
        Dim processEdit As Boolean = True
        Dim partialSuccess As Boolean = False

        Dim screenFields As Fields = _cfg.Fields

        ' This also guards the Alt+S path, which calls the handler without a button click.
        If screenFields.GridSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Edit Then
            Exit Sub
        End If

        ' process grid
        If processGrid Then

            ' Grid_Save's result decides the follow-up below. Success refreshes the whole screen.
            ' Failure reloads only the grid and shows the save error.
            If processEdit Then processEdit = _cfg.DataBinder.Grid_Save()

            If screenFields.Grid.IsPartialSuccess Then partialSuccess = True

            If screenFields.Grid.HasError Then
                ' With ErrorCount = 3 the message starts "3 record(s) could not be saved."
                screenFields.Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", screenFields.Grid.ErrorCount)
            Else
                screenFields.Grid.SaveErrorMessage = Nothing
            End If
        End If

        If (processGrid And processEdit) Then
            _cfg.Refresh()
        ElseIf processGrid Then
            _cfg.DataBinder.Refresh_Grid()
            If screenFields.Grid.HasError Then MessageBoxHelper.ShowOK(screenFields.Grid.SaveErrorMessage, False)
        End If

    End Sub

    ''' <summary>
    ''' Discards the changes by refreshing the screen.
    ''' </summary>
    Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)

        Dim screenFields As Fields = _cfg.Fields

        ' Edits are discarded by reloading. RefreshGrids_GridTab always reloads when the grid is
        ' dirty.
        _cfg.Refresh()


    End Sub

    Friend Sub Grid_Leave(sender As Object, e As EventArgs)

        Dim screenFields As Fields = _cfg.Fields
        ' Leaving the grid removes an incomplete new row rather than leaving it to fail
        ' validation.
        If Not screenFields.Grid.CurrentRow(False) Is Nothing AndAlso screenFields.Grid.CurrentRow(False).IsNewRow AndAlso Not Grid_RowIsValid(screenFields.Grid.CurrentRow(True)) Then
            screenFields.Grid.DeleteCurrentRow()
        End If

    End Sub


End Class

End Namespace
