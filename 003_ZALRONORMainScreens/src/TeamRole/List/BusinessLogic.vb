' Implements the behaviour of an editable team role grid: keyboard shortcuts, row validation,
' toggling deletes, save and cancel, and switching the main form into and out of a modal state.
' Grid events call into these methods. Each edit passes through Grid_GridChanged, which
' re-validates the row and recomputes permissions. As a result, Save is enabled only while
' something is dirty and every row passes Grid_RowIsValid. Saving goes through the data binder.
' Afterwards it either refreshes the whole configuration or reloads the grid and shows an error
' summary.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.ZALRONOREnumerations
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Main.Screens.Controls
Imports ZALRONOR.Main.Screens.Controls.Buttons
Imports ZALRONOR.Main.Screens.Controls.Labels
Imports ZALRONOR.Main.Screens.Controls.Lists
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports System.Windows.Forms

Namespace TeamRole.List
''' <summary>
''' Holds no state of its own beyond the configuration, which supplies the fields, data binder and
''' this instance back again.
''' </summary>
Public Class BusinessLogic

  ''' <summary>
  ''' Shared screen configuration through which every method reaches Fields, DataBinder and
  ''' BusinessLogic.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' The ElseIf chain handles one key per press. F12 and F11 only move focus to Save or Cancel.
  ''' Alt+S and Alt+C also run the click handler, but only on the Grid tab and only while that
  ''' button's current permission is Enabled.
  ''' </summary>
  Public Sub KeyDown(ByVal e As KeyEventArgs)
    With _cfg

      ' ====================
      ' (Save) Button Clicks
      ' ====================

      If e.KeyCode = Keys.F12 Then
        If .Fields.Tabs.SelectedTab = "Grid" Then
          _cfg.Fields.GridSaveButton.Select()
        End If

      ElseIf e.Alt And e.KeyCode = Keys.S Then
        If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
          If .Fields.Tabs.SelectedTab = "Grid" Then
            .Fields.GridSaveButton.Select()
            ' Called with Nothing arguments because the handler ignores sender and e; it re-checks
            ' the Save permission itself.
            .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
          End If
        End If

        ' ====================
        ' (Cancel) Button Clicks
        ' ====================

      ElseIf e.KeyCode = Keys.F11 Then
        If .Fields.Tabs.SelectedTab = "Grid" Then
          _cfg.Fields.GridCancelButton.Select()
        End If

      ElseIf e.Alt And e.KeyCode = Keys.C Then
        If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
          If .Fields.Tabs.SelectedTab = "Grid" Then
            .Fields.GridCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
        End If

      End If
    End With
  End Sub

  ''' <summary>
  ''' Initialises the grid on first use. It then reloads through the data binder in three cases: the
  ''' screen is not yet initialised, the grid holds unsaved changes, or Grid_DATA reports invalid
  ''' data.
  ''' </summary>
  Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
    If Not _cfg.Fields.Grid.IsInitialised Then
      _cfg.Fields.Grid.Initialise()
    End If
    'Refresh if Is not initialised or is dirty or the data is invalid due to constraints
    If Not _cfg.IsInitialised OrElse
           _cfg.Fields.Grid.IsDirty OrElse
           Not Grid_DATA.IsValid Then
      _cfg.DataBinder.Refresh_Grid()
    End If
  End Sub

  Public Sub Grid_GridChanged(sender As Object, row As GridRow)
    If row IsNot Nothing Then
      ' Caches the row's validation result in the ISVALID column, so Grid_IsValid can scan that
      ' column instead of re-validating every row.
      row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
    End If
    ' Permissions are recomputed after every change, even when no row is passed.
    Grid_RefreshControlPermissions((UserInteractionType.FunctionalElement), _cfg.Fields.Grid.Name)
  End Sub

  Public Sub Grid_ButtonClick(ByVal sender As Object,
                              ByVal buttonName As String,
                              ByVal row As GridRow)
    With _cfg.Fields
      Select Case buttonName
        Case "GRID_DELETEBUTTON"
          ' A row that is neither flagged as added nor has a TeamRoleID only gets a message, and
          ' the grid is left unchanged.
          If Not .Grid.CurrentRow(False).IsAdded AndAlso _
            .Grid.CurrentRow(False).Value(Fields.Grid_Columns.TeamRoleID) Is Nothing Then    ' not in db and added by user
            Dim s As String = "This row cannot be deleted as it does not exist in the database"
            MessageBoxHelper.ShowOK(s, False)
            Exit Sub
          End If


          ' A row with no ID (Nothing or DBNull) is removed outright. A row with an ID is only
          ' flagged: ISDELETED flips, so clicking delete twice on a saved row restores it. Flagged
          ' rows always pass Grid_RowIsValid.
          If .Grid.CurrentRow(False).Value(Fields.Grid_Columns.TeamRoleID) Is Nothing OrElse
             .Grid.CurrentRow(False).Value(Fields.Grid_Columns.TeamRoleID) Is DBNull.Value Then
            .Grid.DeleteCurrentRow()
          Else
            .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)
          End If
          .Grid.RepaintCurrentRow()
          ' Marking the grid dirty and running the change handler makes the screen modal and
          ' refreshes Save and Cancel permissions.
          .Grid.IsDirty = True
          Grid_GridChanged(.Grid, .Grid.CurrentRow(False))

      End Select
    End With
  End Sub

  Friend Sub Grid_RowClick(ByVal sender As Object,
                           ByVal column As GridColumn,
                           ByVal row As GridRow)
    With _cfg.Fields
      ' Only a click on the error button column of a row whose error flag is set opens a message;
      ' empty error text falls back to a generic one.
      If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then
        If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
          MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT), False)
        Else
          MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
        End If
      End If
    End With
  End Sub

  Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType,
                                             Optional ByVal gridName As String = Nothing)
    ' Static keeps the last modal state between calls and starts False, so the main form is
    ' touched only when the state actually changes.
    Static _isPrevModal As Boolean

    'Apply permissions to Fields
    With _cfg.Fields
      ' The screen is modal while either the data binder or the grid has unsaved changes.
      Dim isModal = (_cfg.DataBinder.IsDirty Or  _
                    _cfg.Fields.Grid.IsDirty)
      Dim isValid = True
      isValid = isValid And Grid_IsValid()


      ' For example, the first edit turns isModal True against a previous False. The main form
      ' then goes modal, its menus become read-only and other windows' grids are disabled. Later
      ' edits skip this block until saving or cancelling clears both dirty flags.
      If Not (isModal = _isPrevModal) Then
        _isPrevModal = isModal
        App.MainForm.IsModal = isModal
        Dim mainMenuPermission, gridPermission As PermissionType
        If isModal Then mainMenuPermission = PermissionType.ReadOnly Else mainMenuPermission = PermissionType.Enabled
        If isModal Then gridPermission = PermissionType.Disabled Else gridPermission = PermissionType.Enabled
        App.MainForm.SetNonActiveWindows(mainMenuPermission, gridPermission)
        App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = mainMenuPermission
        App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = mainMenuPermission
      End If

      ' Save needs unsaved changes and a valid grid; Cancel needs only unsaved changes.
      If isModal AndAlso isValid Then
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

      ' A disabled grid or one with no data never blocks saving.
      If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .Grid.Data Is Nothing Then
        Return True
      End If

      ' Collects the rows whose cached ISVALID value is False.
      Dim recs = From row In .Grid.Data
                Where Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)
                Select row

      'If isdirty and the grid has a new row and
      If Not recs.Any AndAlso _
        .Grid.IsDirty AndAlso  _
       .Grid.IsCurrentRowNew Then
        Return Grid_RowIsValid(.Grid.CurrentRow(True))
      Else
        Return Not recs.Any
      End If
    End With
  End Function

  ''' <summary>
  ''' For a row not flagged deleted, TeamRoleName must be present and HourlyRate must be present and
  ''' not negative. For example, a rate of 0 passes, while -5 or an empty rate fails.
  ''' </summary>
  Public Function Grid_RowIsValid(ByVal row As GridRow) As Boolean
    With _cfg.Fields

      'deleted rows are always valid
      If row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED) Then
        Return True
      End If

      If row.ValidationValue(Fields.Grid_Columns.TeamRoleName) Is Nothing Then
        Return False
      End If

      If row.ValidationValue(Fields.Grid_Columns.HourlyRate) Is Nothing Then
        Return False
      End If

      If row.ValidationValue(Fields.Grid_Columns.HourlyRate) < 0 Then
        Return False
      End If

      Return True
    End With
  End Function

  ''' <summary>
  ''' isValidSave and gridSaved both start True, so only the result of Grid_Save decides which path
  ''' runs below.
  ''' </summary>
  Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)
    Dim isValidSave = True
    Dim gridSaved = True
    Dim hasErrors As Boolean = False

    With _cfg.Fields
      'If we currently do not have edit permission do not save.
      If .GridSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then
        Exit Sub
      End If

      If isValidSave Then
        If gridSaved Then
          gridSaved = _cfg.DataBinder.Grid_Save()
        End If

        'Current batched SP is completed so handle errors for this batch
        If .Grid.IsPartialSuccess Then
          hasErrors = True
        End If

        ' The message counts failed rows. For example, an ErrorCount of 2 gives "2 record(s) could
        ' not be saved. ..."; without errors the message is cleared.
        If .Grid.HasError Then
          .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. " +
           "Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
        Else
          .Grid.SaveErrorMessage = Nothing
        End If
      End If

      ' On success the whole configuration is refreshed, which also recomputes permissions. On
      ' failure only the grid is reloaded and the error summary is shown.
      If isValidSave And gridSaved Then
        _cfg.Refresh()
      Else
        If isValidSave Then
          _cfg.DataBinder.Refresh_Grid()
          If .Grid.HasError Then
            MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
          End If
        End If
      End If
    End With
  End Sub

  ''' <summary>
  ''' Configuration.Refresh reloads the grid through RefreshGrids_GridTab because the grid is dirty,
  ''' and then recomputes permissions.
  ''' </summary>
  Public Sub CancelButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  ''' When focus leaves the grid, a new row that fails validation is removed, so a half-entered row
  ''' cannot keep the grid invalid.
  ''' </summary>
  Friend Sub Grid_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
    With _cfg.Fields
      If .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow(False).IsNewRow AndAlso Not Grid_RowIsValid(.Grid.CurrentRow(True)) Then
        .Grid.DeleteCurrentRow()
      End If
    End With
  End Sub

End Class
End Namespace
