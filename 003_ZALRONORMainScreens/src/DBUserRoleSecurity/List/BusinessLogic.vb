' Handles the user's actions on a list screen of user role security rows: keyboard shortcuts, grid
' refresh, opening the editor for a row, and the filter panel's buttons and combo boxes. Every
' handler works through the one Configuration given to the constructor, using its Fields,
' DataBinder, flags and refresh methods. A change to a filter drops the cached grid item, resets
' IsFilterButtonClicked and hides the content panel. Pressing the filter button sets the flag
' again and refreshes. A row double click takes the same path as the edit button, which opens the
' editor dialog with the row's ID and refreshes the list afterwards unless the dialog was
' cancelled.
Namespace DBUserRoleSecurity.List

    Public Class BusinessLogic

        ''' <summary>
        ''' Screen configuration given at construction; every handler below reads controls, data
        ''' binder and screen flags through this one instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region "Functions"

        Public Sub KeyDown(e As KeyEventArgs)

            With _cfg
                If e.KeyCode = Keys.F11 Then

                ElseIf e.Alt And (e.KeyCode = Keys.C) Then

                ElseIf e.KeyCode = Keys.F4 Then
                    ' The filter panel column width shows whether the panel is collapsed. A width
                    ' of 0 means collapsed, so the expand button is highlighted; any other width
                    ' highlights the collapse button.
                    If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If

                ElseIf e.Alt And (e.KeyCode = Keys.F) Then
                    ' Checking the button's current permission keeps the shortcut from running a
                    ' filter that the button itself would not allow.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then
                        ' Focus moves to the button first, as it would on a mouse click, and then
                        ' the click handler runs with no sender or event args.
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If

                ElseIf e.Alt And (e.KeyCode = Keys.L) Then
                    ' Unlike Alt+F, the clear shortcut has no permission check.
                    .Fields.FilterPanelClearButton.Select()
                    .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)

                End If
            End With

        End Sub

#End Region

#Region "Data Actions"

#Region "Refresh"

        ''' <summary>
        ''' Initialises the grid on first use and then decides whether to reload it.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            '
            ' Refresh the datasources and grids for GridTab
            '
            If Not _cfg.Fields.Grid.IsInitialised = True Then
                _cfg.Fields.Grid.Initialise()
            End If

            ' A reload happens when the screen is not yet initialised, the grid is dirty, or
            ' Grid_DATA is not valid. For example, IsInitialised True, IsDirty False and IsValid
            ' True give Not(True) OrElse Not(True) = False, so the current rows are kept.
            If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
            End If

        End Sub

#End Region

#Region "Row Command Double Click"


        ''' <summary>
        ''' Dispatches grid row buttons by name; only the edit button's name is handled, and any
        ''' other name does nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As System.Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_EDITDBUSERROLESECURITYBUTTON"
                        ' A row with no ID leaves without opening the dialog, so the editor is
                        ' never spawned with an empty ID.
                        If row.Value(Fields.Grid_Columns.UserRoleSecurityID) Is Nothing Then Exit Sub
                        ' Opens the editor as a dialog and passes the row's ID through the
                        ' editor's SpawnParameters, whose setter also marks HasSpawnCallValue.
                        Dim screenResult As RalnoRo.WinForms.Layout.Screens.ScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(DBUserRoleSecurity.Editor.Configuration), New ZALRONOR.Main.Screens.DBUserRoleSecurity.Editor.SpawnParameters() With {
                            .UserRoleSecurityID = CType(row.Value(Fields.Grid_Columns.UserRoleSecurityID), Integer?)
                        })
                        ' The list refreshes after any result other than Cancel, and also after a
                        ' cancelled dialog when HasRowVersionValidation is set.
                        If screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If
                End Select
            End With

        End Sub

        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            '
            ' Defer to the clicking of the Edit button for our row double click actions
            '
            With _cfg.Fields
                ' A double click opens the editor only when the edit button would be usable: full
                ' permission, or edit permission on a button that is neither a data action nor
                ' modal.
                If Fields.Grid_Columns.EditDBUserRoleSecurityButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full _
                    OrElse (Fields.Grid_Columns.EditDBUserRoleSecurityButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit AndAlso Not Fields.Grid_Columns.EditDBUserRoleSecurityButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditDBUserRoleSecurityButton.ControlPermissions.IsModal) Then

                    Grid_ButtonClick(sender, "GRID_EDITDBUSERROLESECURITYBUTTON", row)
                End If
            End With

        End Sub

#End Region

#Region "Filter Buttons"


        Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)
            '
            ' Apply the filters and refresh the screen
            '
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' Records that filters were applied explicitly; both combo box handlers reset this
                ' to False on any change.
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With

        End Sub


        Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            '
            ' Clear Filters
            '
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' New spawn parameters discard any values the screen was opened with before the
                ' refresh runs.
                _cfg.SpawnParameters = New SpawnParameters
                .UserRoleIDFilterComboBox.SelectedValue = Nothing
                .SecurityGroupIDFilterComboBox.SelectedValue = Nothing
                ' The combo boxes are cleared and the flags set before Refresh, so the refresh
                ' sees empty filters and the filter button not clicked.
                .IsUserDefinedFilter = True
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With

        End Sub

        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

            RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            With _cfg
                ' After collapsing, focus moves on from the first control of the content panel.
                ' The cast assumes the panel found under CONTENT_PANEL is a TableLayoutPanel with
                ' at least one control.
                .SelectNextControl(CType(.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
            End With

        End Sub

        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

            RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            With _cfg
                ' After expanding, focus goes to the first filter control.
                .SelectFirstFilter()
            End With

        End Sub

#End Region

#Region "Filter ComboBoxes"

        ''' <summary>
        ''' Runs on each change of the user role filter. The steps match the security group handler,
        ''' so a change to one should be mirrored in the other.
        ''' </summary>
        Public Sub UserRoleIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    '
                    ' Set the current permission type, based on if the filters are valid
                    '
                    If _cfg.DataBinder.Filters_IsValid Then
                        ' Validity is rechecked on every change, so the filter button's modal
                        ' permission switches between Full and None as the user edits the filters.
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.None
                    End If


                    Grid_DATA.CacheItem = Nothing

                    '
                    ' Hide the Content panel when a filter criteria has been changed.
                    '
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch exDse As ZALRONOR.Common.Structures.ScreenDataException
                ' Screen data exceptions carry their own error type and user message. Any other
                ' exception is reported as ScreenUnhandledError with its stack trace. Neither is
                ' rethrown.
                _cfg.SetAbortAndClose(exDse.ErrorType, exDse.Message, exDse.ParameterText, exDse.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                '
                ' If an abort and close request has occured during the filter validation phase of the screen initialisation,
                ' carry out the abort and close.
                '
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\DBUserRoleSecurity\DBUserRoleSecurity.List\BusinessLogic.vb", "UserRoleIDFilterComboBox_SelectedValueChanged")
                End If

            End Try

        End Sub


        ''' <summary>
        ''' Same steps as the user role handler, applied to the security group combo box.
        ''' </summary>
        Public Sub SecurityGroupIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    '
                    ' Set the current permission type, based on if the filters are valid
                    '
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.None
                    End If


                    Grid_DATA.CacheItem = Nothing

                    '
                    ' Hide the Content panel when a filter criteria has been changed.
                    '
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch exDse As ZALRONOR.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exDse.ErrorType, exDse.Message, exDse.ParameterText, exDse.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                '
                ' If an abort and close request has occured during the filter validation phase of the screen initialisation,
                ' carry out the abort and close.
                '
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\DBUserRoleSecurity\DBUserRoleSecurity.List\BusinessLogic.vb", "SecurityGroupIDFilterComboBox_SelectedValueChanged")
                End If

            End Try

        End Sub


#End Region


#End Region

    End Class

End Namespace
