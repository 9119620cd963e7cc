' Drives an editable grid of rows keyed by VATTypeID and named by VATTypeName, all through the
' shared configuration that exposes the fields, the data binder and a whole-screen refresh. Each
' edit, delete or sort passes through Grid_GridChanged, which stamps the row's validity flag and
' recomputes permissions. Grid_IsValid combines those flags so that Save is enabled only for a
' dirty, fully valid grid, while dirtiness also locks the main form's menus. Save goes through
' DataBinder.Grid_Save and then either refreshes the whole configuration or reloads the grid and
' reports errors. Keyboard shortcuts reach the same button handlers.
Imports System.Windows.Forms
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.Extensions

Namespace VATType.List
  Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' F12 and F11 only move focus to the save or cancel button. Alt+S and Alt+C also require the
    ''' button to be enabled and then call its handler directly with Nothing for both arguments.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

      With _cfg
        'Save Form: F12
        If e.KeyCode = Keys.F12 Then
          Select Case True
            Case .Fields.Tabs.SelectedTab = "Grid"
              _cfg.Fields.GridSaveButton.Select()
          End Select
          'Save Form: Alt + S
        ElseIf e.Alt And e.KeyCode = Keys.S Then
          Select Case True
            Case .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Grid"
              .Fields.GridSaveButton.Select()
              .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
          End Select
          'Cancel Form: F11
        ElseIf e.KeyCode = Keys.F11 Then
          Select Case True
            Case .Fields.Tabs.SelectedTab = "Grid"
              _cfg.Fields.GridCancelButton.Select()
          End Select
          'Cancel Form: Alt + C
        ElseIf e.Alt And e.KeyCode = Keys.C Then
          Select Case True
            Case .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Grid"
              .Fields.GridCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End Select
        End If
      End With
    End Sub

    ''' <summary>
    ''' The grid is initialised lazily on first use. Data is reloaded when the configuration is not
    ''' yet initialised, when the grid has unsaved edits, or when Grid_DATA reports that it is
    ''' invalid.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
      If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

      If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
        _cfg.DataBinder.Refresh_Grid()
      End If
    End Sub

    ''' <summary>
    ''' The row's stored COLUMN_ISVALID flag is what Grid_IsValid later scans. A Nothing row skips
    ''' the stamp, but permissions are still recomputed.
    ''' </summary>
    Public Sub Grid_GridChanged(sender As Object, row As GridRow)
      If Not row Is Nothing Then _
        row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)

      Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Editing,
                                     CType(_cfg.Fields.Grid, Control).Name)
    End Sub

    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
      With _cfg.Fields
        Select Case buttonName
          'Undo row delete if button clicked twice
          Case "GRID_DELETEBUTTON"
            'New rows
            If Not .Grid.CurrentRow.IsAdded AndAlso .Grid.CurrentRow.Value(Fields.Grid_Columns.VATTypeID) Is Nothing Then
              MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
              Exit Sub

            ElseIf .Grid.CurrentRow.Value(Fields.Grid_Columns.VATTypeID) Is Nothing OrElse
              .Grid.CurrentRow.Value(Fields.Grid_Columns.VATTypeID) Is DBNull.Value Then
              .Grid.DeleteCurrentRow()

            Else
              ' Toggling the flag means a second click restores the row, and Grid_RowIsValid
              ' treats flagged rows as valid.
              .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) =
                Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)

            End If

            'Make sure the data is refreshed in the buffer
            .Grid.RepaintCurrentRow()

            ' The grid is marked dirty before the recompute so that the permission pass sees the
            ' change.
            .Grid.IsDirty = True

            Grid_GridChanged(.Grid, .Grid.CurrentRow)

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
    ''' The stored error text is shown only when the error-button column is clicked on a flagged
    ''' row. Empty text gets a generic message instead.
    ''' </summary>
    Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)
      With _cfg.Fields
        If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso
          row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then
          If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
            MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)))
          Else
            MessageBoxHelper.ShowOK("The error message could not be retrieved")
          End If
        End If
      End With
    End Sub

    ''' <summary>
    ''' Holds the dirty state last pushed to the main form. It starts False, so calls made while the
    ''' grid is clean skip the main-form updates.
    ''' </summary>
    Private _isModal As Boolean

    Public Sub Grid_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType,
                                              Optional gridName As String = Nothing)
      Dim isValidGrid = True

      With _cfg.Fields
        'anything in the grids is dirty
        Dim isDirty = _cfg.DataBinder.IsDirty Or _cfg.Fields.Grid.IsDirty
        ' isValidGrid is fixed at True, so enableGrid equals Grid_IsValid().
        Dim enableGrid = isValidGrid And Grid_IsValid()

        ' When the dirty state has not changed, the main-form updates are skipped, but the button
        ' permissions below are still recomputed on every call.
        If isDirty = _isModal Then GoTo Skip

        _isModal = isDirty

        App.MainForm.IsModal = isDirty

        Dim leftPermission As PermissionType
        Dim topPermission As PermissionType

        If isDirty Then
          leftPermission = PermissionType.Disabled
          topPermission = PermissionType.ViewOnly
        Else
          leftPermission = PermissionType.Enabled
          topPermission = PermissionType.Enabled
        End If

        App.MainForm.SetNonActiveWindows(leftPermission, topPermission)

        App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = leftPermission
        App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = leftPermission

Skip:

        'save button is always available when viewing
        If isDirty AndAlso enableGrid Then _
            .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled _
            Else .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ViewOnly

        'cancel button is always enabled when a question is in progress
        If isDirty Then
          ' Save becomes Enabled only when the grid is dirty and valid, otherwise it is ViewOnly.
          ' Cancel follows the dirty state alone.
          .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ViewOnly
        End If

        .Grid.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    ''' A ViewOnly grid or one with no data counts as valid. Otherwise no data row may have its flag
    ''' False, and rows whose flag is still null are not counted. When the grid is dirty and the
    ''' current row is new, that row must also pass Grid_RowIsValid.
    ''' </summary>
    Public Function Grid_IsValid() As Boolean
      With _cfg.Fields
        If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.ViewOnly OrElse .Grid.Data Is Nothing Then Return True

        Return Not (From row In .Grid.Data
                    Where Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)
                    Select row).Any AndAlso
               (Not .Grid.IsDirty OrElse Not .Grid.IsCurrentRowNew OrElse Grid_RowIsValid(.Grid.CurrentRow(True)))
      End With
    End Function

    ''' <summary>
    ''' A row flagged for deletion passes regardless of its content. Any other row needs a
    ''' VATTypeName; for example, a new row with no name returns False.
    ''' </summary>
    Public Function Grid_RowIsValid(row As GridRow) As Boolean
      With _cfg.Fields
        Select Case True
          Case CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED))
            'Deleted existing row
            Return True
          Case (row.ValidationValue(Fields.Grid_Columns.VATTypeName) Is Nothing)
            'New or existing row
            Return False
          Case Else
            Return True
        End Select
      End With
    End Function

    ''' <summary>
    ''' Returns at once unless the save button is enabled, which also guards the Alt+S path.
    ''' dataBinderSaved is always True, so the result of Grid_Save alone chooses between a full
    ''' refresh and a grid reload.
    ''' </summary>
    Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)
      Dim dataBinderSaved As Boolean = True
      Dim sqlSaved As Boolean = True
      Dim sqlPartialSave As Boolean = False

      With _cfg.Fields
        If .GridSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub

        If dataBinderSaved Then
          If sqlSaved Then sqlSaved = _cfg.DataBinder.Grid_Save()

          If .Grid.IsPartialSuccess Then sqlPartialSave = True

          If .Grid.HasError Then
            ' For example, an ErrorCount of 3 produces "3 record(s) could not be saved...".
            .Grid.SaveErrorMessage = .Grid.ErrorCount & " record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
          Else
            .Grid.SaveErrorMessage = Nothing
          End If
        End If

        If dataBinderSaved And sqlSaved Then
          _cfg.Refresh()
        Else
          If dataBinderSaved Then
            ' On failure only the grid is reloaded, and the error message is shown only when the
            ' grid reports errors.
            _cfg.DataBinder.Refresh_Grid()

            If .Grid.HasError Then MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
          End If
        End If
      End With
    End Sub

    ''' <summary>
    ''' Cancelling discards edits through the same _cfg.Refresh call that ends a successful save.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        _cfg.Refresh()
      End With
    End Sub

    Friend Sub Grid_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' Removes the current new row on leaving, but only when that row fails validation.
        If .Grid.CurrentRow IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow AndAlso Not Grid_RowIsValid(.Grid.CurrentRow(True)) Then
          ' Removing the row here keeps an invalid blank new row from staying behind and blocking
          ' Grid_IsValid.
          .Grid.DeleteCurrentRow()
        End If
      End With

    End Sub

  End Class
End Namespace
