Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base

Namespace EndClient.List

    ''' <summary>
    ''' Grid logic for end clients: row checks, delete marking, save and cancel, and locking other
    ''' windows while edits are pending.
    ''' </summary>
    Public Class BusinessLogic

#Region " PRIVATE FIELDS "

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Holds the modal state last applied to the main form, so other windows are only reset
        ''' when that state changes.
        ''' </summary>
        Private _isModalFormActive As Boolean

#End Region

#Region " CONSTRUCTOR "

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " KEY DOWN HANDLING "

        Public Sub KeyDown(ByVal e As KeyEventArgs)

            With _cfg

                ' Short cut keys for saving and cancelling
                If e.KeyCode = Keys.F12 Then
                    ' F12 Keys - First check if the current tab is the Grid tab. If this is the case, move the focus to the save button of the menu.
                    If .Fields.Tabs.SelectedTab = "Grid" Then
                        ' F12 only moves focus to the save button. It does not save.
                        _cfg.Fields.GridSaveButton.Select()
                    End If

                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' ALT + S Keys - First check if the current tab is the Grid tab. If this is the case, perform a Click on the save button of the menu.
                    If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Full AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
                        .Fields.GridSaveButton.Select()
                        ' The handler ignores sender and e, so passing Nothing is enough. It also
                        ' rechecks the button permission itself.
                        .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                    End If

                ElseIf e.KeyCode = Keys.F11 Then
                    ' F11 Keys - First check if the current tab is the Grid tab. If this is the case, move the focus to the cancel button of the menu.
                    If .Fields.Tabs.SelectedTab = "Grid" Then
                        _cfg.Fields.GridCancelButton.Select()
                    End If

                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    ' ALT + C Keys - First check if the current tab is the Grid tab. If this is the case, perform a Click on the cancel button of the menu.
                    If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Full AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
                        .Fields.GridCancelButton.Select()
                        ' Alt+C cancels only when the cancel button has Full permission, which
                        ' happens only while there are unsaved edits.
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If

                End If

            End With

        End Sub

#End Region

#Region " GRID TAB HANDLING "

        ''' <summary>
        ''' Refresh the details grid
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

            ' The grid is initialised once, on first refresh.
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            ' The grid reloads when the configuration is not initialised, when the grid is dirty,
            ' or when Grid_DATA is not valid.
            If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
            End If

        End Sub

        Public Sub Grid_GridChanged(sender As Object, row As Controls.Grids.GridRow)

            ' The row validity is stored in COLUMN_ISVALID, which Grid_IsValid reads. When the row
            ' is Nothing, this step is skipped, but permissions are still refreshed.
            If row Is Nothing = False Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)

            ' Ensure permissions are refreshed
            Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.CellEdit, _cfg.Fields.Grid.Name)

        End Sub

#End Region

#Region " BUTTON CLICK HANDLING "

        ''' <summary>
        ''' Acts on the grid's current row, not on the row argument.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As Controls.Grids.GridRow)

            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_DELETEBUTTON"
                        ' An existing row with no EndClientID has nothing to delete, so the method
                        ' exits before the grid is marked dirty.
                        If Not .Grid.CurrentRow.IsAdded AndAlso .Grid.CurrentRow.Value(Fields.Grid_Columns.EndClientID) Is Nothing Then
                            WinForms.Helpers.MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                            GoTo CleanExit
                        ElseIf .Grid.CurrentRow.Value(Fields.Grid_Columns.EndClientID) Is Nothing OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.EndClientID) Is DBNull.Value Then
                            ' An added row with no ID is removed outright.
                            .Grid.DeleteCurrentRow()
                        Else
                            ' A stored row is only flagged. A second click clears the flag again.
                            .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                        End If
                        .Grid.RepaintCurrentRow()
                        ' Marking the grid dirty makes the refresh below switch the screen into
                        ' modal state.
                        .Grid.IsDirty = True
                        Grid_GridChanged(.Grid, .Grid.CurrentRow)
                End Select
            End With

CleanExit:

        End Sub

        Friend Sub Grid_RowClick(sender As Object, column As Controls.Grids.GridColumn, row As Controls.Grids.GridRow)

            With _cfg.Fields
                ' A message is shown only for a click on the error button of a row whose error
                ' flag is set.
                If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
                    If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        WinForms.Helpers.MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)), False)
                    Else
                        ' Fallback message used when the error flag is set but the error text is
                        ' empty.
                        WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If
            End With

        End Sub

#End Region

#Region " ROW VALIDATION "

        ''' <summary>
        ''' Set Grid Permissions - Similar to how we set permissions in the Save Routine,
        ''' as a form is in modal state while a grid row is in edit mode, the screen should
        ''' default to modal permissions in both cases.
        ''' </summary>
        ''' <param name="userInteractionType">The type of user interaction that has triggered the method being run.  
        ''' If - triggered from Grid_GridChanged method - this is a value of CellEdit. If called from the row Validating event
        ''' then a value of RowValidating is specified</param>
        ''' <param name="gridName">The name of the grid for validation. If null then all grids are validated,
        ''' this is to ensure we can refresh permissions against the current control being validated. If
        ''' different controls are validated we need to do our best to ensure save and cancel buttons remain
        ''' enabled once data has been input. If not these buttons can become disabled as the validating control events
        ''' can fire when the cursor is clicked on elsewhere.</param>
        Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

            ' isBound is always True, so buttonContext equals Grid_IsValid().
            Dim isBound As Boolean = True
            Dim modalPermissionType, nonModalPermissionType As Security.PermissionType

            ' Now set flag if we are in modal state
            With _cfg.Fields

                ' Any unsaved change, whether in the binder or the grid, puts the screen into
                ' modal state.
                Dim currentControlIsModal As Boolean = _cfg.DataBinder.IsDirty Or _cfg.Fields.Grid.IsDirty

                ' Check the validity of grid records.
                Dim buttonContext As Boolean = isBound And Grid_IsValid()

                ' Main form and menu permissions are only touched when the modal state flips, not
                ' on every cell edit.
                If currentControlIsModal <> _isModalFormActive Then
                    _isModalFormActive = currentControlIsModal
                    App.MainForm.IsModal = currentControlIsModal
                    ' Set permissions on other non-modal screens
                    If currentControlIsModal Then
                        ' While modal, this screen's menus become view-only and other windows are
                        ' disabled. Leaving modal state restores Full to both.
                        modalPermissionType = Security.PermissionType.ViewAllowed
                        nonModalPermissionType = Security.PermissionType.Disabled
                    Else
                        modalPermissionType = Security.PermissionType.Full
                        nonModalPermissionType = Security.PermissionType.Full
                    End If
                    App.MainForm.SetNonActiveWindows(modalPermissionType, nonModalPermissionType)

                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                End If
                ' Now set save button
                If currentControlIsModal AndAlso buttonContext Then .GridSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Full _
                 Else .GridSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled

                ' Now set cancel button
                If currentControlIsModal Then .GridCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Full _
                    Else .GridCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled


                ' Reset Details grid(s) Can Insert states and set permissions
                .Grid.ApplyPermissionType()

            End With

        End Sub

#End Region

#Region " GRID VALIDATION "

        ''' <summary>
        ''' Check that all detail grid rows are valid.
        ''' </summary>
        Public Function Grid_IsValid() As Boolean

            With _cfg.Fields
                ' A disabled grid, or a grid with no data, counts as valid and does not block
                ' save.
                If .Grid.ControlPermissions.CurrentPermissionType = Security.PermissionType.Disabled _
                OrElse .Grid.Data Is Nothing Then Return True

                ' Only rows flagged False count as invalid. A row whose flag is null is not
                ' counted.
                Dim rowList = (From row In .Grid.Data Where Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName) Select row)

                ' A new current row that has no flag yet is validated directly.
                If Not rowList.Any() AndAlso .Grid.IsDirty AndAlso .Grid.IsCurrentRowNew Then
                    Return Grid_RowIsValid(.Grid.CurrentRow(True))
                Else
                    Return Not rowList.Any()
                End If

            End With

        End Function

        ''' <summary>
        ''' Determine if grid row is valid
        ''' </summary>
        ''' <param name="row"></param>
        ''' <returns></returns>
        Public Function Grid_RowIsValid(ByVal row As Controls.Grids.GridRow) As Boolean

            With _cfg.Fields
                ' A row flagged for deletion is always valid, so missing fields do not block its
                ' deletion.
                If row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED) Then Return True

                If row.ValidationValue(Fields.Grid_Columns.EndClientName) Is Nothing Then Return False

                Return True
            End With

        End Function

#End Region

#Region " BUTTON CLICK HANDLING "

        Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)

            ' Execute save routine. Save routine always takes the view from view-mode to 
            ' form edit mode if save is successful. Therefore the cancel button
            ' doesn't need to contain code to return from read-edit to read-only
            ' mode (i.e. the editbar only has one cancel button, no save and cancel)

            Dim onDataSaveIsValid As Boolean = True
            Dim onSQLObjectsSaveIsValid As Boolean = True
            Dim reloadForm As Boolean = False

            With _cfg.Fields

                ' Permission is checked here as well because Alt+S calls this method directly.
                If Not .GridSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Full Then
                    GoTo CleanExit
                End If

                ' ******************** VALIDATE DATA *****************
                If onDataSaveIsValid Then

                    ' ****************************************************************************************
                    ' Perform SQl Object Data Save (only if CommanderValidation is valid).
                    ' ****************************************************************************************
                    If onSQLObjectsSaveIsValid Then onSQLObjectsSaveIsValid = _cfg.DataBinder.Grid_Save()

                    ' ****************************************************************************************
                    ' Updated grids will be partially saved if some children records have failed 
                    ' validation whilst commander remains unchanged and other grid records are saved OK. 
                    ' This property is used to record the status. If a record fails validation then the  
                    ' reloadform field will be set to show that the form needs to be refreshed along with  
                    ' the error icons and error messages. A messagebox containing the validation errors 
                    ' is shown after the form is refreshed.
                    ' ****************************************************************************************
                    If .Grid.IsPartialSuccess Then reloadForm = True

                    If .Grid.HasError Then
                        ' For example, an ErrorCount of 3 gives "3 record(s) could not be
                        ' saved...".
                        .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                    Else
                        .Grid.SaveErrorMessage = Nothing
                    End If

                End If

                ' ****************************************************************************************
                ' If all data is saved successfully then auto-refresh the form data. The displayedForm
                ' needs to be refreshed when all data has saved successfully in order to repopulate any child grids
                ' with the primary key fields (which have now been populated by the data save)
                ' A save message is also displayed to the user.
                ' ****************************************************************************************
                If onDataSaveIsValid And onSQLObjectsSaveIsValid Then

                    ' On full success the whole screen reloads, which clears dirty state and
                    ' leaves modal mode.
                    _cfg.Refresh()

                Else

                    'Errors or Partial Save. 
                    If onDataSaveIsValid Then
                        'Commander data saved ok.
                        ' ****************************************************************************************
                        ' If errors reloads the form but we need to reload variable and listing panels
                        ' ****************************************************************************************
                        _cfg.DataBinder.Refresh_Grid()

                        ' The message is shown after the grid reloads, so the error icons are
                        ' already visible when it appears.
                        If .Grid.HasError Then
                            WinForms.Helpers.MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
                        End If

                    Else
                        'Commander save failed.
                        'Do nothing. Commander shows message box.
                    End If

                End If

            End With

CleanExit:

        End Sub


        ''' <summary>
        ''' Cancel discards edits by reloading the screen from stored data. There is no permission
        ''' check here. The Alt+C path checks permission before calling it.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                ' Re-initialise fields with current commander data state.
                _cfg.Refresh()
            End With

        End Sub

        Friend Sub Grid_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                'Remove rows otherwise causes validation issues with an empty row in the grid
                If .Grid.CurrentRow IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow AndAlso Not Grid_RowIsValid(.Grid.CurrentRow(True)) Then
                    .Grid.DeleteCurrentRow()
                End If
            End With

        End Sub


#End Region

    End Class

End Namespace
