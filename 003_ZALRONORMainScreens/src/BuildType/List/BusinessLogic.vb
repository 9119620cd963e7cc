' Implements the behaviour of the build type list screen: keyboard shortcuts, row validation,
' delete toggling, save, cancel, and locking the main form while the grid holds unsaved changes.
' It reaches everything through the Configuration passed to its constructor. That Configuration's
' Fields supply the grid, tabs and buttons, and its DataBinder loads and saves the data. Grid
' edits arrive in Grid_GridChanged, which stores each row's validity in the COLUMN_ISVALID cell
' and then recomputes button and window permissions; Grid_IsValid later reads those cells back.
' Save and Cancel both finish through Configuration.Refresh, which reloads the Grid tab and reruns
' the permission logic.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Grids


Namespace BuildType.List

Public Class BusinessLogic

  ''' <summary>
  ''' Shared screen context; every handler goes through it to reach the grid, tabs, buttons and data
  ''' binder.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

  '*****************************************************
  '* Keyboard: CF-480
  '*****************************************************
#Region " KeyDown "
  ''' <summary>
  ''' F12 and F11 only move focus to the Save or Cancel button. Alt+S and Alt+C also run the save or
  ''' cancel handler, but only when that button is currently Enabled and the Grid tab is selected.
  ''' In VB, = binds tighter than And, so e.Alt And e.KeyCode = Keys.S tests Alt together with S.
  ''' </summary>
  Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

    With _cfg
      If e.KeyCode = System.Windows.Forms.Keys.F12 Then
        If .Fields.Tabs.SelectedTab = "Grid" Then _cfg.Fields.GridSaveButton.Select()
      Else
        If e.Alt And e.KeyCode = System.Windows.Forms.Keys.S Then
          If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            If .Fields.Tabs.SelectedTab = "Grid" Then
              .Fields.GridSaveButton.Select()
              ' Called directly with Nothing arguments; the handler uses neither argument and
              ' repeats its own Enabled check before saving.
              .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
            End If
          End If
        Else
          If e.KeyCode = System.Windows.Forms.Keys.F11 Then
            If .Fields.Tabs.SelectedTab = "Grid" Then _cfg.Fields.GridCancelButton.Select()
          Else
            If e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then
              If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                If .Fields.Tabs.SelectedTab = "Grid" Then
                  .Fields.GridCancelButton.Select()
                  .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If
              End If
            End If
          End If
        End If
      End If

    End With

  End Sub
#End Region

  '*****************************************************
  '* Grid: CF-64
  '*****************************************************

#Region " RefreshGrids_GridTab "
  ''' <summary>
  ''' Initialises the grid on first use. It then reloads data through DataBinder.Refresh_Grid unless
  ''' the screen is already initialised, the grid is clean and Grid_DATA is valid. So the first
  ''' Refresh from ShowScreen, while IsInitialised is still False, always loads. Any Refresh while
  ''' the grid is dirty, as from Cancel, also reloads from the data binder.
  ''' </summary>
  Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As System.EventArgs)

    If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
    If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then _cfg.DataBinder.Refresh_Grid()

  End Sub
#End Region

#Region " Grid_GridChanged "
  ''' <summary>
  ''' Stores the row's current validity in its COLUMN_ISVALID cell so Grid_IsValid can scan the data
  ''' later, then recomputes permissions; a Nothing row skips the first step but still refreshes
  ''' permissions.
  ''' </summary>
  Public Sub Grid_GridChanged(ByVal sender As Object, ByVal row As GridRow)

    If Not row Is Nothing Then
      row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
    End If

    Grid_RefreshControlPermissions(UserInteractionType.UserInteraction, _cfg.Fields.Grid.Name)

  End Sub
#End Region

#Region " Grid_ButtonClick "
  ''' <summary>
  ''' Only GRID_DELETEBUTTON is handled, and it acts on the grid's current row rather than on the
  ''' row argument.
  ''' </summary>
  Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

    With _cfg.Fields
      Select Case buttonName
        Case "GRID_DELETEBUTTON"

          ' A row that is not flagged as added and whose BuildTypeID is Nothing is refused. A
          ' DBNull ID is not Nothing, so such a row passes this check and is removed outright
          ' below.
          If Not .Grid.CurrentRow(False).IsAdded AndAlso .Grid.CurrentRow(False).Value(Fields.Grid_Columns.BuildTypeID) Is Nothing Then
            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
            Exit Sub
          End If

          ' Rows without a stored ID are removed from the grid. Rows with an ID only flip
          ' COLUMN_ISDELETED, so a second click restores them. Example: an ID of 7 with the flag
          ' False becomes True, and clicking again sets it back to False.
          If .Grid.CurrentRow(False).Value(Fields.Grid_Columns.BuildTypeID) Is Nothing OrElse .Grid.CurrentRow(False).Value(Fields.Grid_Columns.BuildTypeID) Is DBNull.Value Then
            .Grid.DeleteCurrentRow()

          Else
            .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)

          End If

          .Grid.RepaintCurrentRow()
          ' Marking the grid dirty makes the screen modal in Grid_RefreshControlPermissions,
          ' reached through the Grid_GridChanged call that follows. That shows Cancel, and Save as
          ' well when every row validates.
          .Grid.IsDirty = True

          Grid_GridChanged(.Grid, .Grid.CurrentRow(False))

      End Select
    End With

  End Sub
#End Region

#Region " Grid_RowClick "
  Friend Sub Grid_RowClick(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)

    With _cfg.Fields
      ' The stored error text is shown only when the error button column is clicked and
      ' COLUMN_ERRORFLAG is True; an empty text gives a generic message instead.
      If (column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG))) Then
        If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
          MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)), False)
        Else
          MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
        End If
      End If
    End With

  End Sub
#End Region

  '*****************************************************
  '* Control Permissions: CF-172
  '*****************************************************
#Region " Control_RefreshControlPermissions "
#Region " Variables "
  ''' <summary>
  ''' Modal means the data binder or the grid holds unsaved changes. The form-wide part runs only
  ''' when that state differs from the previous call. The state is tracked in a Static local, which
  ''' persists per BusinessLogic instance and starts False, so the first call on a clean screen
  ''' changes nothing there.
  ''' </summary>
  Public Sub Grid_RefreshControlPermissions(ByVal interactionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

    Static lastIsModal As Boolean
    Dim isEnabled As Boolean = True
    Dim isModal As Boolean = _cfg.DataBinder.IsDirty Or _cfg.Fields.Grid.IsDirty
    ' isEnabled is always True here, so isValid is just the result of Grid_IsValid.
    Dim isValid As Boolean = isEnabled And Grid_IsValid()
    Dim permissionType As RalnoRo.WinForms.Security.PermissionType
    Dim nonActiveWindowPermissionType As RalnoRo.WinForms.Security.PermissionType

#End Region

#Region " Handle modal window changes "
    With _cfg.Fields
      'Windows apply to individual screen instances
      If isModal <> lastIsModal Then

        ' The new state is recorded before the form is changed, so repeated calls in the same
        ' state skip this block.
        lastIsModal = isModal
        App.MainForm.IsModal = isModal

        ' Entering modal state passes Disabled for the active window and Hidden for the others and
        ' disables both menus; leaving it passes Enabled throughout.
        If isModal Then
          permissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          nonActiveWindowPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        Else
          permissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
          nonActiveWindowPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        End If

        'Form-wide permission changes
        App.MainForm.SetNonActiveWindows(permissionType, nonActiveWindowPermissionType)

        'Menu window changes
        App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permissionType
        App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permissionType

      End If

#End Region

#Region " Save Button "
      ' Save shows only when there are unsaved changes and every row validates, while Cancel shows
      ' whenever there are unsaved changes. Example: a new row with no name makes isValid False,
      ' so Save is hidden while Cancel stays enabled.
      If isModal AndAlso isValid Then
        'Base permission type
        .GridSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
      Else
        .GridSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
      End If
#End Region

#Region " Cancel Button "
      If isModal Then
        .GridCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
      Else
        .GridCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
      End If
#End Region

      'Apply changes to all grid cells
      .Grid.ApplyPermissionType()
    End With

  End Sub
#End Region

#Region " Grid_IsValid "
  ''' <summary>
  ''' A hidden grid, or one with no data, counts as valid. Otherwise rows whose COLUMN_ISVALID is
  ''' False are invalid. A null flag compares as unknown, so the Where clause leaves it out and that
  ''' row counts as valid.
  ''' </summary>
  Public Function Grid_IsValid() As Boolean

    With _cfg.Fields

      If .Grid.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden OrElse _
         .Grid.Data Is Nothing Then Return True

      Dim invalidRows = From row In .Grid.Data _
                        Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName) = False _
                        Select row

      ' A new current row may not yet carry its own flag in Data, so when no stored row is invalid
      ' it is validated directly.
      If Not invalidRows.Any AndAlso .Grid.IsDirty AndAlso .Grid.IsCurrentRowNew Then
        Return Grid_RowIsValid(.Grid.CurrentRow(True))
      End If

      Return Not invalidRows.Any
    End With

  End Function
#End Region

#Region " Grid_RowIsValid "
  'This function determines whether the passed row is in a valid or invalid state
  Public Function Grid_RowIsValid(ByVal row As GridRow) As Boolean

    With _cfg.Fields
      'No validation if the row has been deleted
      If CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then Return True

      ' The name is the only required field checked: a BuildTypeName of Nothing fails and any
      ' other value passes.
      If row.ValidationValue(Fields.Grid_Columns.BuildTypeName) Is Nothing Then Return False
      Return True
    End With

  End Function
#End Region

  '*****************************************************
  '* Save: CF-108
  '*****************************************************
#Region " GridSaveButton_Click "
#Region " Variables "
  ''' <summary>
  ''' isValidated starts True and nothing here clears it, and isSaved also starts True, so each
  ''' permitted click runs DataBinder.Grid_Save exactly once.
  ''' </summary>
  Public Sub GridSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    Dim isValidated As Boolean = True
    Dim isSaved As Boolean = True
    Dim isPartialSuccess As Boolean = False

#End Region

    With _cfg.Fields

#Region " Security Check "
      'Don't allow the save to continue if the button is disabled (should not be possible)
      If Not .GridSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
        Exit Sub
      End If
#End Region

#Region " Save and format any messages "
      If isValidated Then
#Region " Save "
        If isSaved Then isSaved = _cfg.DataBinder.Grid_Save
        If .Grid.IsPartialSuccess Then isPartialSuccess = True
#End Region

        If .Grid.HasError Then
          ' The summary uses the grid's ErrorCount; for example, 2 gives "2 record(s) could not be
          ' saved..." followed by the instruction text.
          .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
        Else
          .Grid.SaveErrorMessage = Nothing
        End If

      End If
#End Region

#Region " Check successful "
      ' A successful save refreshes the whole screen, reloading the grid and recomputing
      ' permissions. A failed one only reloads the grid through the data binder and then shows the
      ' error summary.
      If isValidated And isSaved Then
        _cfg.Refresh()
      Else
        If isValidated Then
          _cfg.DataBinder.Refresh_Grid()
          If .Grid.HasError Then MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
        End If
      End If
#End Region

    End With

  End Sub
#End Region

  '*****************************************************
  '* Cancel: CF-112
  '*****************************************************
#Region " CancelButton_Click "
  ''' <summary>
  ''' Cancelling is just a screen refresh: with the Grid tab selected and the grid dirty,
  ''' RefreshGrids_GridTab reloads the grid through DataBinder.Refresh_Grid.
  ''' </summary>
  Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    With _cfg.Fields
      _cfg.Refresh()
    End With

  End Sub
#End Region

  '*****************************************************
  '* Leave Events
  '*****************************************************
#Region " Grid_Leave "
  Friend Sub Grid_Leave(ByVal sender As Object, ByVal e As System.EventArgs)

    With _cfg.Fields
      ' On leaving the grid, the current row is dropped if it is an invalid unsaved new row, so an
      ' abandoned entry is not left behind.
      If .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow(False).IsNewRow AndAlso Not Grid_RowIsValid(.Grid.CurrentRow(True)) Then .Grid.DeleteCurrentRow()
    End With
  End Sub
#End Region

End Class
End Namespace
