' Runs the client type list screen: keyboard shortcuts, grid row validation, delete toggling, save
' and cancel. All state is reached through the shared configuration, which holds the controls in
' Fields and does loading and saving through DataBinder. Each grid change writes the row's
' validity into COLUMN_ISVALID and then calls Grid_RefreshControlPermissions. That method reads
' those flags through Grid_IsValid and puts the main form into a modal state while there are
' unsaved edits. Save and cancel both end by refreshing the configuration, which brings the screen
' back to its non-modal state.
Imports ZALRONOR.Common
Imports System.Data.SqlClient
Imports RalnoRo.WinForms
Imports ZALRONOR.Common.Entities
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Legacy
Imports ZALRONOR.Main.UserPermissionLevel
Imports RalnoRo.WinForms.Layout.Panels

Namespace ClientType.List
  Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' F12 and F11 only move focus to the save or cancel button. Alt+S and Alt+C also run the
    ''' matching handler, but only when that button is enabled and the Grid tab is selected. F12 is
    ''' tested first, so Alt+F12 just moves focus.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
      With _cfg
        If e.KeyCode = Keys.F12 Then
          If .Fields.Tabs.SelectedTab = "Grid" Then _cfg.Fields.GridSaveButton.Select()
        ElseIf e.Alt And e.KeyCode = Keys.S Then
          If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            ' The click handler is called directly with Nothing arguments, which works because it
            ' never reads sender or e.
            If .Fields.Tabs.SelectedTab = "Grid" Then .Fields.GridSaveButton.Select() : .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
          End If

        ElseIf e.KeyCode = Keys.F11 Then
          If .Fields.Tabs.SelectedTab = "Grid" Then _cfg.Fields.GridCancelButton.Select()

        ElseIf e.Alt And e.KeyCode = Keys.C Then
          If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            If .Fields.Tabs.SelectedTab = "Grid" Then .Fields.GridCancelButton.Select() : .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If

        End If
      End With

    End Sub

    Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
      If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
      ' A reload happens only when the configuration is not initialised, the grid has unsaved
      ' edits, or Grid_DATA reports its data as invalid.
      If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then Exit Sub
      ''  refresh the appropriate grid if current data is not valid
      _cfg.DataBinder.Refresh_Grid()
    End Sub

    Public Sub Grid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
      ' The stored flag lets Grid_IsValid check every row without running row validation again.
      If row IsNot Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
      Grid_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.Grid.Name)
    End Sub

    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "GRID_DELETEBUTTON"
            If Not .Grid.CurrentRow.IsAdded AndAlso .Grid.CurrentRow.Value(Fields.Grid_Columns.ClientTypeID) Is Nothing Then
              MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
              Exit Sub
            End If
            ' A row without a ClientTypeID (Nothing or DBNull) is removed straight away. A saved
            ' row only has its deleted flag flipped, so a second press restores it.
            If .Grid.CurrentRow.Value(Fields.Grid_Columns.ClientTypeID) Is Nothing OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.ClientTypeID) Is DBNull.Value Then
              .Grid.DeleteCurrentRow()
            Else
              .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
            End If
            .Grid.RepaintCurrentRow()
            ' Marking the grid dirty makes the permission refresh below treat the screen as having
            ' unsaved edits.
            .Grid.IsDirty = True
            Grid_GridChanged(.Grid, .Grid.CurrentRow)
        End Select
      End With
    End Sub

    Friend Sub Grid_RowClick(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
      With _cfg.Fields
        ' The message box only opens for a click on the error button column of a row whose error
        ' flag is set.
        If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
          If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
            MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)))
          Else
            MessageBoxHelper.ShowOK("The error message could not be retrieved")
          End If
        End If
      End With
    End Sub

    Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
      ' A Static local in an instance method keeps its value between calls on this object. It
      ' starts False, so the main form is only updated when the modal state actually changes.
      Static wasModal As Boolean
      ' This is always True, so enabledForGridValid comes down to Grid_IsValid alone.
      Dim allToolBarsEnabled As Boolean = True
        Dim saveButtonPermission As PermissionType
        Dim cancelButtonPermission As PermissionType

        With _cfg.Fields
            Dim isModal As Boolean = _cfg.DataBinder.IsDirty Or _cfg.Fields.Grid.IsDirty
            Dim enabledForGridValid As Boolean = allToolBarsEnabled And Grid_IsValid()

            If isModal <> wasModal Then
                wasModal = isModal
                App.MainForm.IsModal = isModal
                ' While edits are pending, the other windows get ReadOnly and Disabled and both
                ' menus get ReadOnly. Leaving that state sets them all back to Enabled.
                If isModal Then
                    saveButtonPermission = PermissionType.ReadOnly
                    cancelButtonPermission = PermissionType.Disabled
                Else
                    saveButtonPermission = PermissionType.Enabled
                    cancelButtonPermission = PermissionType.Enabled
                End If
                App.MainForm.SetNonActiveWindows(saveButtonPermission, cancelButtonPermission)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = saveButtonPermission
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = saveButtonPermission
            End If

            ' Save is enabled only when edits are pending and every row is valid. Cancel is
            ' enabled whenever edits are pending.
            If isModal AndAlso enabledForGridValid Then
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

            Else
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            If isModal Then
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

            Else
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            .Grid.ApplyPermissionType()
        End With
    End Sub

    Public Function Grid_IsValid() As Boolean
      With _cfg.Fields
        ' A disabled grid, or one with no data, counts as valid.
        If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .Grid.Data Is Nothing Then Return True
        ' Not applied to a null Boolean? gives null, which Where treats as false. So a row whose
        ' ISVALID flag was never set is not counted as invalid.
        Dim invalidRows = From row In .Grid.Data Where Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName) Select row
        ' A new row being edited may not have its flag stored yet, so it is validated directly
        ' when it is the only possible problem.
        If Not invalidRows.Any AndAlso .Grid.IsDirty AndAlso .Grid.IsCurrentRowNew Then Return Grid_RowIsValid(.Grid.CurrentRow(True))
        Return Not invalidRows.Any
      End With
    End Function

    Public Function Grid_RowIsValid(row As GridRow) As Boolean
      With _cfg.Fields
        ' A row marked deleted is always valid, whatever its contents. Otherwise the only rule is
        ' that ClientTypeName is not Nothing.
        If row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED) Then Return True
        If row.ValidationValue(Fields.Grid_Columns.ClientTypeName) Is Nothing Then
          Return False
        End If
        Return True
      End With
    End Function

    ''' <summary>
    ''' valid is never changed and saveSuccess starts True, so every enabled click runs Grid_Save.
    ''' </summary>
    Public Sub GridSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      Dim valid As Boolean = True
      Dim saveSuccess As Boolean = True
      Dim partialSuccess As Boolean = False

      With _cfg.Fields
        If .GridSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub

        If valid Then
          If saveSuccess Then saveSuccess = _cfg.DataBinder.Grid_Save()
          If .Grid.IsPartialSuccess Then partialSuccess = True
          If .Grid.HasError Then
            ' For example, an ErrorCount of 2 gives "2 record(s) could not be saved. …".
            .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
          Else
            .Grid.SaveErrorMessage = Nothing
          End If
        End If
        ' A successful save refreshes the whole configuration. A failed one only reloads the grid
        ' and then shows the stored error message.
        If valid And saveSuccess Then
          _cfg.Refresh()
        ElseIf valid Then
          _cfg.DataBinder.Refresh_Grid()
          If .Grid.HasError Then MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
        End If
      End With
    End Sub

    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        ' Cancel throws away pending edits by refreshing the whole configuration, the same path a
        ' successful save takes.
        _cfg.Refresh()
      End With
    End Sub

    Friend Sub Grid_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
      With _cfg.Fields
        ' Leaving the grid drops an unfinished new row when its validation fails, so it cannot hold
        ' the screen invalid.
        If .Grid.CurrentRow IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow AndAlso Not Grid_RowIsValid(.Grid.CurrentRow(True)) Then
          .Grid.DeleteCurrentRow()
        End If
      End With
    End Sub
  End Class
End Namespace
