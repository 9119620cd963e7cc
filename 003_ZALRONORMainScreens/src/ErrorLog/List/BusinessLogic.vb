' Drives the error-log list screen: keyboard shortcuts, grid refresh and row editing, and the
' filter panel's buttons, change handlers and range checks. Every method works through the one
' Configuration passed to the constructor, reading its Fields controls and DataBinder and changing
' its shared flags IsFilterButtonClicked and IsAbortAndClose. Filter edits drop
' Grid_DATA.CacheItem, re-evaluate whether the filter button may be used and hide stale results.
' Only the filter button, clearing the filters or an editor dialog that was not plainly cancelled
' call Refresh. Handlers for filter changes trap their own exceptions and hand a recorded abort to
' the main form.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Logic
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Validation
Imports ZALRONOR.Common.XSL
Imports System.ComponentModel
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Menus
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Docking
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Layout.MDI
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces.ViewInterfaces

Namespace ErrorLog.List

    ''' <summary>
    ''' Holds no state beyond the configuration. Its methods take event-handler signatures, and
    ''' KeyDown and Grid_RowDoubleClick route work back through the configuration's BusinessLogic or
    ''' this class's own Grid_ButtonClick.
    ''' </summary>
    Public Class BusinessLogic


#Region "Member Variables - Private"

        ''' <summary>
        ''' Shared screen configuration. Fields, data binder, spawn parameters and screen flags are
        ''' all reached through it, so every handler here reads and changes the same object.
        ''' </summary>
        Private ReadOnly _cfg As Screens.ErrorLog.List.Configuration

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Stores the configuration as given. No member checks it, so a Nothing config only shows
        ''' up as a NullReferenceException in the first handler that uses it.
        ''' </summary>
        Public Sub New(config As Screens.ErrorLog.List.Configuration)
            _cfg = config
        End Sub

#End Region

#Region "Event Methods"

        ''' <summary>
        ''' Maps screen keys to filter-panel actions. Branches are tested in order and only the
        ''' first match runs: F11 and Alt+C are swallowed, F4 highlights whichever filter-panel
        ''' toggle applies, Alt+F runs the filter and Alt+L clears it. Any other key falls through
        ''' with no effect.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            With _cfg

                'NOTE: Do NOT set keypreview = true in the Grid OnEndSetup, 
                '           otherwise it will conflict with KEYDOWN functionality in the MainForm

                Select Case e.KeyCode
                    Case Keys.F11
                        'Do Nothing
                    Case Else
                        ' Alt+C is matched first so it never reaches the later branches. The
                        ' non-short-circuit And on two Booleans gives the same result as AndAlso
                        ' here.
                        If (e.Alt And e.KeyCode = Keys.C) Then
                            'Do NOthing (ALT+C) is used
                        ElseIf (e.KeyCode = Keys.F4) Then
                            ' A zero-width expanded filter column means the panel is collapsed, so
                            ' the expand button is highlighted; any other width highlights the
                            ' collapse button. This branch tests KeyCode only, so F4 with any
                            ' modifier, Alt+F4 included, lands here.
                            If (App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0) Then
                                _cfg.Fields.FilterPanelExpandButton.Highlight()
                            Else
                                _cfg.Fields.FilterPanelCollapseButton.Highlight()
                            End If
                        ElseIf (e.Alt And e.KeyCode = Keys.F) Then
                            ' Alt+F follows the filter button's current permission. When that
                            ' permission is not Enabled, the shortcut does nothing, just as a
                            ' disabled button would.
                            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                                ' Focus moves to the button before the click handler runs. The
                                ' handler is reached through the configuration's BusinessLogic
                                ' with Nothing sender and args, which FilterButton_Click never
                                ' reads.
                                .Fields.FilterPanelFilterButton.Select()
                                .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                            End If
                        ElseIf (e.Alt And e.KeyCode = Keys.L) Then
                            ' Unlike Alt+F, clearing has no permission check, so Alt+L always
                            ' resets the filters and reloads.
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                End Select

            End With

        End Sub

        ''' <summary>
        ''' Refreshes the grid when its tab is shown. The grid is initialised lazily on first visit.
        ''' After that, a reload is skipped only when the screen is initialised, the grid is not
        ''' dirty and Grid_DATA.IsValid() holds; if any of the three fails, DataBinder.Refresh_Grid
        ''' reloads it.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg
                If Not .Fields.Grid.IsInitialised Then
                    .Fields.Grid.Initialise()
                End If
                If (.IsInitialised AndAlso Not .Fields.Grid.IsDirty) AndAlso Grid_DATA.IsValid() Then
                    'Do NOthing - already validated 
                Else
                    .DataBinder.Refresh_Grid()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Dispatches grid button clicks by button name. Only the edit-error-log button is handled,
        ''' so any other name does nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

            With _cfg.Fields
                Select Case buttonName
                    Case .Grid_Columns.EditErrorLogButton.Name
                        ' Rows with no ErrorLogID value cannot be opened, so the click is ignored
                        ' before any dialog is shown.
                        If row.Value(Fields.Grid_Columns.ErrorLogID) Is Nothing Then
                            Exit Sub
                        End If

                        ' Opens the editor screen as a dialog and passes the row's ErrorLogID
                        ' through its SpawnParameters. Execution continues with the ScreenResult
                        ' the dialog returns.
                        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.ErrorLog.Editor.Configuration), New Screens.ErrorLog.Editor.SpawnParameters() With {
                                 .ErrorLogID = row.Value(Fields.Grid_Columns.ErrorLogID)})

                        ' The list reloads whenever the dialog did not end in Cancel, and also
                        ' after a Cancel when HasRowVersionValidation is set. Only a plain Cancel
                        ' leaves the grid as it was.
                        If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If

                End Select
            End With
        End Sub

        ''' <summary>
        ''' Double-clicking a row acts as the edit button when that button is Enabled, or when it is
        ''' ReadOnly and is neither a data action nor modal. Any other permission state ignores the
        ''' double-click.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
            With _cfg.Fields
                If (Fields.Grid_Columns.EditErrorLogButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.Grid_Columns.EditErrorLogButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.EditErrorLogButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditErrorLogButton.ControlPermissions.IsModal)) Then
                    ' Passes a literal button name. Grid_ButtonClick opens the editor only if this
                    ' text equals EditErrorLogButton.Name; otherwise the double-click has no
                    ' effect.
                    Grid_ButtonClick(sender, "GRID_EDITERRORLOGBUTTON", row)
                End If
            End With
        End Sub


        ''' <summary>
        ''' Runs the filter. Grid_DATA.CacheItem is discarded so the following Refresh starts
        ''' without it. IsFilterButtonClicked is set before Refresh so the reload sees that the user
        ''' asked for results.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With

        End Sub

        ''' <summary>
        ''' Restores default filters and reloads. The screen's spawn parameters are replaced with a
        ''' fresh SpawnParameters and the text and combo filters become Nothing. Both dates become
        ''' RENNONOR.SysDateTime rather than empty, and the IsError check box is ticked.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.SpawnParameters = New SpawnParameters
                .ErrorTypeIDFilterComboBox.SelectedValue = Nothing
                .ErrorNoFilterTextBox.Value = Nothing
                .UserNameFilterTextBox.Value = Nothing
                .WebUserNameFilterTextBox.Value = Nothing
                .MajorVersionFilterTextBox.Value = Nothing
                .MinorVersionFilterTextBox.Value = Nothing
                .DateFromFilterDatePicker.Value = RENNONOR.SysDateTime
                .DateToFilterDatePicker.Value = RENNONOR.SysDateTime
                .IsErrorFilterCheckBox.IsChecked = True
                .DBSearchTextFilterTextBox.Value = Nothing
                ' The flag is cleared before Refresh, the reverse of FilterButton_Click, so the
                ' reload after a clear is not treated as a filter-button run.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With

        End Sub

        ''' <summary>
        ''' Collapses the filter panel, then moves focus forward from the first control of the
        ''' content panel. The cast needs the content panel to be a TableLayoutPanel, and
        ''' Controls(0) needs it to hold at least one control; otherwise this throws.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
        End Sub

        ''' <summary>
        ''' Expands the filter panel and then puts focus on the first filter, the mirror of the
        ''' collapse handler.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub


        ''' <summary>
        ''' Every filter change follows the same steps. It re-runs DataBinder.Filters_IsValid and
        ''' enables or disables the filter button to match, then drops Grid_DATA.CacheItem. Once the
        ''' screen is initialised, it also clears IsFilterButtonClicked and hides the content panel,
        ''' so results from the old filters stay hidden until the filter button is pressed again.
        ''' </summary>
        Public Sub ErrorTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Validity is judged by DataBinder over the filters, not by this combo box's
                    ' value alone.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    ' Before initialisation the handler still updates the button and the cache,
                    ' but leaves IsFilterButtonClicked and the content panel alone. Changes made
                    ' before the screen is initialised therefore never hide the content panel.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException already carries its error type, parameter text and user
                ' message, so they are recorded as given.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception becomes ScreenUnhandledError, with the stack trace as
                ' parameter text and no user message.
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                ' The flag is read in Finally, so an abort already recorded on the configuration
                ' is reported here too, not only one set by the catches above. The source path and
                ' handler name passed to ScreenCriticalError identify where it fired.
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ErrorLog\ErrorLog.List\BusinessLogic.vb", "ErrorTypeIDFilterComboBox_SelectedValueChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same change flow as the error-type combo box. The error number's range is checked
        ''' separately, when focus leaves the box, in ErrorNoFilterTextBox_Leave.
        ''' </summary>
        Public Sub ErrorNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ErrorLog\ErrorLog.List\BusinessLogic.vb", "ErrorNoFilterTextBox_TextChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same change flow. User name has no leave-time range check, so only Filters_IsValid
        ''' governs it.
        ''' </summary>
        Public Sub UserNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ErrorLog\ErrorLog.List\BusinessLogic.vb", "UserNameFilterTextBox_TextChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same change flow for the web user name filter, which likewise has no leave-time check in
        ''' this class.
        ''' </summary>
        Public Sub WebUserNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ErrorLog\ErrorLog.List\BusinessLogic.vb", "WebUserNameFilterTextBox_TextChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same change flow. The value's range is enforced on leaving the box by
        ''' MajorVersionFilterTextBox_Leave.
        ''' </summary>
        Public Sub MajorVersionFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ErrorLog\ErrorLog.List\BusinessLogic.vb", "MajorVersionFilterTextBox_TextChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same change flow. MinorVersionFilterTextBox_Leave enforces the range when focus moves
        ''' away.
        ''' </summary>
        Public Sub MinorVersionFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ErrorLog\ErrorLog.List\BusinessLogic.vb", "MinorVersionFilterTextBox_TextChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same change flow for the start date. ClearFilterButton_Click resets this picker to
        ''' RENNONOR.SysDateTime rather than Nothing.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ErrorLog\ErrorLog.List\BusinessLogic.vb", "DateFromFilterDatePicker_ValueChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same change flow for the end date, whose MinValue and MaxValue bounds are enforced on
        ''' leaving by DateToFilterDatePicker_Leave.
        ''' </summary>
        Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ErrorLog\ErrorLog.List\BusinessLogic.vb", "DateToFilterDatePicker_ValueChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same change flow, fired on toggle. Clearing the filters leaves this box ticked rather
        ''' than unset.
        ''' </summary>
        Public Sub IsErrorFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ErrorLog\ErrorLog.List\BusinessLogic.vb", "IsErrorFilterCheckBox_ToggleStateChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same change flow for the free-text search filter, which has no leave handler here.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ErrorLog\ErrorLog.List\BusinessLogic.vb", "DBSearchTextFilterTextBox_TextChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Clears an out-of-range error number when focus leaves the box, after telling the user
        ''' which bound was broken. An empty box passes, since both checks need a value.
        ''' </summary>
        Public Sub ErrorNoFilterTextBox_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If Not .ErrorNoFilterTextBox.Value Is Nothing AndAlso .ErrorNoFilterTextBox.Value < .ErrorNoFilterTextBox.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("* Error No is less than the minimum value ({0})", .ErrorNoFilterTextBox.MinValue), False)
                    .ErrorNoFilterTextBox.Value = Nothing
                End If
                ' The lower-bound check may already have set Value to Nothing, so the Nothing
                ' guard stops a second message. With MinValue 1 and MaxValue 100, entering 0 gives
                ' one "less than" message and an empty box, 150 gives one "greater than" message,
                ' and 50 passes both.
                If Not .ErrorNoFilterTextBox.Value Is Nothing AndAlso .ErrorNoFilterTextBox.Value > .ErrorNoFilterTextBox.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("* Error No is greater than the maximum value ({0})", .ErrorNoFilterTextBox.MaxValue), False)
                    .ErrorNoFilterTextBox.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same bound check for major version: a value below MinValue or above MaxValue is reported
        ''' with the limit and then cleared.
        ''' </summary>
        Public Sub MajorVersionFilterTextBox_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If Not .MajorVersionFilterTextBox.Value Is Nothing AndAlso .MajorVersionFilterTextBox.Value < .MajorVersionFilterTextBox.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("* Major Version is less than the minimum value ({0})", .MajorVersionFilterTextBox.MinValue), False)
                    .MajorVersionFilterTextBox.Value = Nothing
                End If
                ' Skipped when the minimum check just cleared the value, so at most one message
                ' appears per leave.
                If Not .MajorVersionFilterTextBox.Value Is Nothing AndAlso .MajorVersionFilterTextBox.Value > .MajorVersionFilterTextBox.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("* Major Version is greater than the maximum value ({0})", .MajorVersionFilterTextBox.MaxValue), False)
                    .MajorVersionFilterTextBox.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same bound check for minor version, reporting the limit that was broken before clearing.
        ''' </summary>
        Public Sub MinorVersionFilterTextBox_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If Not .MinorVersionFilterTextBox.Value Is Nothing AndAlso .MinorVersionFilterTextBox.Value < .MinorVersionFilterTextBox.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("* Minor Version is less than the minimum value ({0})", .MinorVersionFilterTextBox.MinValue), False)
                    .MinorVersionFilterTextBox.Value = Nothing
                End If
                ' Guarded by the Nothing test, so a value already cleared by the minimum check
                ' raises no second message.
                If Not .MinorVersionFilterTextBox.Value Is Nothing AndAlso .MinorVersionFilterTextBox.Value > .MinorVersionFilterTextBox.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("* Minor Version is greater than the maximum value ({0})", .MinorVersionFilterTextBox.MaxValue), False)
                    .MinorVersionFilterTextBox.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Date pickers hold nullable dates, so HasValue replaces the Nothing test. The limit is
        ''' shown as dd/MM/yyyy and the out-of-range date is cleared.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("* Error Date From is before the minimum date ({0:dd/MM/yyyy})", .DateFromFilterDatePicker.MinValue), False)
                    .DateFromFilterDatePicker.Value = Nothing
                End If
                ' Runs after the minimum check, which may already have cleared the date, so at
                ' most one message appears per leave.
                If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("* Error Date From is after the maximum date ({0:dd/MM/yyyy})", .DateFromFilterDatePicker.MaxValue), False)
                    .DateFromFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same bound check on the end date. The limit is formatted as dd/MM/yyyy, and the date is
        ''' cleared when it falls outside MinValue to MaxValue.
        ''' </summary>
        Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("* Error Date To is before the minimum date ({0:dd/MM/yyyy})", .DateToFilterDatePicker.MinValue), False)
                    .DateToFilterDatePicker.Value = Nothing
                End If
                ' A date cleared by the earlier check has no value, so only one limit message can
                ' appear.
                If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("* Error Date To is after the maximum date ({0:dd/MM/yyyy})", .DateToFilterDatePicker.MaxValue), False)
                    .DateToFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub


#End Region

    End Class

End Namespace
