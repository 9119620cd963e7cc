Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Enums
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Main.Screens.DBUser.Editor
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Enums
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports _effects = Telerik.WinControls.Effects

Namespace DBUser.List

    ''' <summary>
    ''' Event handlers for the user list screen. Every handler reaches screen state through the
    ''' Configuration passed in, and the Controller attaches them to the controls.
    ''' </summary>
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

#Region " Constructor "

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Screen Events "

        ''' <summary>
        ''' Screen Tab Changed Event
        ''' - Refresh if not initialised or needs refreshing
        ''' </summary>
        Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Refresh decides what to load for the tab now selected, so a tab change only needs to
            ' call it.
            _cfg.Refresh()
        End Sub

        ''' <summary>
        ''' Add Button Clicked
        ''' - Open Editor screen in New DBUSER state
        ''' - Refresh on complete (save)
        ''' </summary>
        Public Sub ADDDBUSERBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' Open Editor screen in New state
                Dim openResult As ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters())

                ' A cancelled editor still forces a reload when HasRowVersionValidation is set, so
                ' rows changed by another client are not left stale in the grid.
                If openResult.Result <> DialogResult.Cancel OrElse openResult.HasRowVersionValidation Then _cfg.Refresh() ' Refresh on *any* type of save, also after concurrent update or validation or cancel
                ' After any cancel, with or without the reload above, focus goes back to the first
                ' filter.
                If openResult.Result = DialogResult.Cancel Then _cfg.SelectFirstFilter()

            End With
        End Sub

        ''' <summary>
        ''' KeyDown event for screen
        ''' </summary>
        ''' <param name="e">The KeyEventArgs</param>
        Public Sub KeyDown(e As KeyEventArgs)
            '
            With _cfg
                ' Leave Keys to main form shortcuts ...
                If e.KeyCode = Keys.F11 Then Exit Sub ' Open / Close Filter Panel
                ' These keys return untouched so the main form's own shortcut handling still
                ' receives them.
                If e.Alt = True And e.KeyCode = Keys.C Then Exit Sub ' Close current screen

                ' F4 only highlights a button. A zero-width expanded filter column means the panel
                ' is collapsed, so Expand is highlighted; otherwise Collapse is.
                If e.KeyCode = Keys.F4 Then
                    ' Expand Filters Panel
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                ElseIf e.Alt = True And e.KeyCode = Keys.F Then

                    ' Filter Panel Filter Button
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Show Then
                        .Fields.FilterPanelFilterButton.Select() ' must be *before* BusinessLogic processing in case of error - see BusinessLogic.ValidateEntry.CloseEventCancelled
                        ' Alt+F runs the filter only while the Filter button has Show permission.
                        ' FilterButton_Click does not read sender or e, so Nothing is passed.
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If

                ElseIf e.Alt = True And e.KeyCode = Keys.L Then

                    ' Filter Panel Clear Filter Button
                    .Fields.FilterPanelClearButton.Select() ' must be *before* BusinessLogic processing in case of error - see BusinessLogic.ValidateEntry.CloseEventCancelled
                    ' ClearFilterButton_Click does not read sender or e, so Nothing is passed.
                    .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)

                End If
                '
            End With
        End Sub

#End Region

#Region "PANEL GRIDS"

        ''' <summary>
        ''' Clicked the GetData button on the GridTab
        ''' - Retrieve the Data and refresh the Screen
        ''' </summary>
        ''' <param name="sender">The sender</param>
        ''' <param name="e">The EventArgs</param>
        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
            '
            If _cfg.Fields.Grid.IsInitialised = False Then
                ' The grid is set up on first use, before any data is bound to it.
                _cfg.Fields.Grid.Initialise()
            End If

            ' First time on screen or new filters selected ? Refresh Grid_DATA
            If _cfg.IsInitialised = False OrElse _cfg.Fields.Grid.IsDirty OrElse Grid_DATA.IsValid = False Then
                ' Rows are reloaded on first show, when the grid is dirty, or when the cached
                ' Grid_DATA is no longer valid. Otherwise the grid keeps its current rows.
                _cfg.DataBinder.Refresh_Grid()
            End If

            '
        End Sub

        ''' <summary>
        ''' Grid button clicked
        ''' </summary>
        ''' <param name="sender">The sender</param>
        ''' <param name="buttonName">The button name</param>
        ''' <param name="row">The grid row</param>
        Public Sub Grid_ButtonClick(ByVal sender As Object, buttonName As String, row As GridRow)
            '
            With _cfg.Fields
                ' Open relevant button
                Select Case buttonName

                    ' *** Editor Screen ***
                    ' If clicked, open in Edit mode for a flag row...
                    Case "GRID_EDITDBUSERBUTTON"
                        ' A row without a DBUserID cannot be opened in the editor, so the click is
                        ' ignored.
                        If row.Value(.Grid_Columns.DBUserID) Is Nothing Then Exit Sub ' Ignore
                        ' Passing DBUserID opens the editor on that user. Spawn parameters without
                        ' it, as used by the Add button, open a new user.
                        Dim openResult As ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters With {.DBUserID = row.Value(Fields.Grid_Columns.DBUserID)})
                        If openResult.Result <> DialogResult.Cancel OrElse openResult.HasRowVersionValidation Then _cfg.Refresh() ' After concurrent update or validation or cancel if currently editing

                    Case "GRID_RESETPASSWORDBUTTON"
                        ' All checks and the confirmation prompt are done inside
                        ' Grid_ResetPasswordButton_Action.
                        _cfg.BusinessLogic.Grid_ResetPasswordButton_Action(row)

                End Select
                '
            End With
        End Sub

        ''' <summary>
        ''' RowDoubleClick event
        ''' - if the user has access
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
            '
            With _cfg.Fields
                ' Editor modal screen
                If .Grid_Columns.EditDBUserButton.ControlPermissions.CurrentPermissionType = PermissionType.Show OrElse (.Grid_Columns.EditDBUserButton.ControlPermissions.CurrentPermissionType = PermissionType.Enable AndAlso Not .Grid_Columns.EditDBUserButton.IsDataAction AndAlso Not .Grid_Columns.EditDBUserButton.ControlPermissions.IsModal) Then
                    ' Double-click edits only when the Edit button is shown, or when it is enabled
                    ' and is neither a data action nor modal. Otherwise the double-click does
                    ' nothing.
                    Grid_ButtonClick(sender, "GRID_EDITDBUSERBUTTON", row) ' Raise the FIRST button event for this column; only if has *not* been disabled, i.e. retained an enabled SECURITY permission e.g. Data or Help Action buttons
                End If
                '
            End With
        End Sub

#End Region

#Region "Panel FILTERS"

        ''' <summary>
        ''' This handler is shared by the Filter button, Alt+F, and Enter in the role combo and the
        ''' search box. Clearing the cache and setting the flag lets Refresh show content and fetch
        ''' rows for the current filters.
        ''' </summary>
        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            '
            With _cfg.Fields
                ' Set to refresh Grid_DATA with latest selected Filters on the next activation -  this only resets on a NEW search
                Grid_DATA.CacheItem = Nothing
                ' Refresh shows content only while this flag is True. Any filter edit sets it back
                ' to False.
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
                '
            End With
        End Sub

        ''' <summary>
        ''' Resets every filter to its default and leaves the content hidden until Filter is clicked
        ''' again.
        ''' </summary>
        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            '
            With _cfg.Fields
                ' Refresh the Grid_DATA every time a FILTER is "Lived" i.e. changed and FILTER button is clicked
                Grid_DATA.CacheItem = Nothing

                ' Reset the Spawn parameters (back to default values - so no "Calling Screen" colum
                _cfg.SpawnParameters = New SpawnParameters

                ' Reset super filters for REMEMBER ME purposes
                .UserRoleIDFilterComboBox.SelectedValue = Nothing

                ' Reset secondary filters
                .IsActiveFilterCheckBox.IsChecked = True

                ' Clear the Search text box
                .DBSearchTextFilterTextBox.Value = Nothing

                .IsNotSystemFilter = True

                ' Disable the Filter button
                _cfg.IsFilterButtonClicked = False
                ' With IsFilterButtonClicked False, this refresh keeps the content panel hidden
                ' even when the reset filters are valid.
                _cfg.Refresh()
                '
            End With
        End Sub

        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            '
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' Focus moves forward from the first control of the content panel, so it does not stay
            ' inside the collapsed filter panel.
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), System.Windows.Forms.TableLayoutPanel).Controls(0), True)
            '
        End Sub

        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            '
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            ' After expanding, focus goes to the first filter, or to the collapse button if no
            ' filter can take focus.
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' SelectedValueChanged Event
        ''' </summary>
        Public Sub UserRoleIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' The three filter-change handlers share the same body. Each enables or disables the
            ' Filter button by filter validity, drops the cached grid data, and, once initialised,
            ' hides content until Filter is clicked. Keep all three in step.
            Try
                With _cfg.Fields

                    ' Set MODAL permissions on FilterButton on change of FILTER so that the GETDATA button is enabled or disabled, depending on validation of FILTERS
                    ' Now done seamlessly in new style using CodeGen
                    ' MODAL = when FILTER button clicked = FALSE i.e. default "modal" state - when a DIFFERENT permission holds true when FILTER button *HAS* been clicked
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Show
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disable
                    End If

                    ' GRID_DATA cache individual filter for Grids e.g Claim.List
                    Grid_DATA.CacheItem = Nothing

                    ' While IsInitialised is False, the content flag and panel visibility are left
                    ' to Refresh.
                    If _cfg.IsInitialised Then
                        ' To disable display of Content panel
                        _cfg.IsFilterButtonClicked = False

                        ' Hide and DISABLE SCREEN from being accessed (menu or double-click from Grid) if the SUPER FILTER is NOT selected
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException
                ' Any failure only flags the screen to abort. The Finally block then reports it
                ' through ScreenCriticalError.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Toggle ToggleStateChanged Event
        ''' </summary>
        Public Sub IsActiveFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Same steps as the role filter handler.
            Try
                With _cfg.Fields

                    ' Set MODAL permissions on FilterButton on change of FILTER so that the GETDATA button is enabled or disabled, depending on validation of FILTERS
                    ' Now done seamlessly in new style using CodeGen
                    ' MODAL = when FILTER button clicked = FALSE i.e. default "modal" state - when a DIFFERENT permission holds true when FILTER button *HAS* been clicked
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Show
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disable
                    End If

                    ' GRID_DATA cache individual filter for Grids e.g Claim.List
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' To disable display of Content panel
                        _cfg.IsFilterButtonClicked = False

                        ' Hide and DISABLE SCREEN from being accessed (menu or double-click from Grid) if the SUPER FILTER is NOT selected
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' TextBox TextChanged Event
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Same steps as the role filter handler, run on every keystroke.
            Try
                With _cfg.Fields

                    ' Set MODAL permissions on FilterButton on change of FILTER so that the GETDATA button is enabled or disabled, depending on validation of FILTERS
                    ' Now done seamlessly in new style using CodeGen
                    ' MODAL = when FILTER button clicked = FALSE i.e. default "modal" state - when a DIFFERENT permission holds true when FILTER button *HAS* been clicked
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Show
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disable
                    End If

                    ' GRID_DATA cache individual filter for Grids e.g Claim.List
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' To disable display of Content panel
                        _cfg.IsFilterButtonClicked = False

                        ' Hide and DISABLE SCREEN from being accessed (menu or double-click from Grid) if the SUPER FILTER is NOT selected
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Requests a password reset for the user in the row, after a confirmation prompt. Each
        ''' refusal ends with a message and no change.
        ''' </summary>
        Friend Sub Grid_ResetPasswordButton_Action(ByVal row As GridRow)
            '
            With _cfg.Fields

                ' The user is read again from the data layer, so the name and email checked below
                ' are current. If the read fails, a message is shown and the click ends.
                Dim userCacheItem As CacheItem = RENNONOR.DataLayer.DBUser.Get(row.Value(.Grid_Columns.DBUserID))
                If userCacheItem.Success = False Then
                    MessageBoxHelper.ShowOK(userCacheItem.UserErrorMessage)
                    Exit Sub
                End If

                ' The logged-in user is refused here and pointed at Change Password instead.
                If row.Value(.Grid_Columns.DBUserID) = WFSV.CurrentUser.UserID Then
                    MessageBoxHelper.ShowOK(String.Format("User {0} is currently logged in, please use the Change Password option instead", userCacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.DBUser.Fields.DISPLAYNAME)))
                Else

                    ' A reset sends new details by email, so a user whose address is null or empty
                    ' is refused before the prompt.
                    If String.IsNullOrEmpty(userCacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.DBUser.Fields.EMAILADDRESS)) Then
                        MessageBoxHelper.ShowOK(String.Format("User {0} has no email address, so password details cannot be reset", userCacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.DBUser.Fields.DISPLAYNAME)))
                    Else

                        If MessageBoxHelper.ShowYesNo(String.Format("Are you sure you wish to reset the password for user {0}?", userCacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.DBUser.Fields.DISPLAYNAME))) = DialogResult.Yes Then

                            ' The reset is requested in a single data layer call, keyed by the
                            ' row's DBUserID.
                            Dim result As ProcResult = RENNONOR.DataLayer.DBUser_PasswordResetRequired.Execute(row.Value(.Grid_Columns.DBUserID))
                            If result.Success = False Then
                                MessageBoxHelper.ShowOK(result.UserErrorMessage)
                                ' Validation failures are only shown to the user. Any other
                                ' failure is also logged.
                                If result.IsNotValidation Then ' Log if error is NON-validation
                                    MainForm.LogScreenProcResultError(result)
                                End If
                                Exit Sub
                            End If

                            ' This message is reached only when the reset call succeeded.
                            MessageBoxHelper.ShowOK(String.Format("The password change request has been submitted.{0}{1}The user will receive an email containing their login details", vbNewLine, vbNewLine))

                        End If

                    End If

                End If
                '
            End With
        End Sub

#End Region

    End Class
End Namespace
