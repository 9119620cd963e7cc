' Handles user actions on the production list screen: keyboard shortcuts, grid refresh, grid row
' buttons, the filter panel buttons and changes to each filter control. Every method works through
' the Configuration held in _cfg, which supplies the controls (Fields), the DataBinder and screen
' state flags such as IsInitialised, IsFilterButtonClicked and IsAbortAndClose. A filter change
' clears Grid_DATA.CacheItem and, once the screen is initialised, resets IsFilterButtonClicked and
' hides the content panel. The grid is reloaded only when the Filter or Clear button calls
' _cfg.Refresh. The filter change handlers turn exceptions into SetAbortAndClose and report the
' screen to the main form in their Finally block.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base

Namespace ProductionList.List
Public Class BusinessLogic
    ''' <summary>
    ''' Screen configuration, set once in the constructor; every handler reads controls and state
    ''' through it, including its own BusinessLogic when shortcuts reuse click handlers.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(
              ByVal Config As Configuration
    )
        _cfg = Config
    End Sub

    ''' <summary>
    ''' F11 and Alt+C are left alone, and F4 highlights the filter panel button that matches the
    ''' panel's current state. Alt+F runs the filter only when the Filter button is enabled, while
    ''' Alt+L runs the clear with no permission check.
    ''' </summary>
    Public Sub KeyDown(
              ByVal E As System.Windows.Forms.KeyEventArgs
    )

        With _cfg

            If E.KeyCode = Windows.Forms.Keys.F11 Then
                Return 'do not process
            ElseIf (E.Alt And E.KeyCode = Windows.Forms.Keys.C) Then
                Return 'do not process
            End If

            If E.KeyCode = Windows.Forms.Keys.F4 Then
                ' A zero width on the expanded filter panel column means the panel is collapsed,
                ' so the expand button is the one highlighted; any other width highlights the
                ' collapse button.
                If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                    _cfg.Fields.FilterPanelExpandButton.Highlight()
                Else
                    _cfg.Fields.FilterPanelCollapseButton.Highlight()
                End If
                ' Returning here keeps F4 from reaching the Alt checks below.
                Return
            End If

            If E.Alt And E.KeyCode = Windows.Forms.Keys.F Then
                ' The shortcut checks the same permission that governs the button, so Alt+F cannot
                ' run a filter the user could not run by clicking.
                If _cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                    _cfg.Fields.FilterPanelFilterButton.Select()
                    ' The click handlers ignore sender and e, so passing Nothing for both is
                    ' enough to reuse them from the keyboard.
                    _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                End If
            ElseIf E.Alt And E.KeyCode = Windows.Forms.Keys.L Then
                _cfg.Fields.FilterPanelClearButton.Select()
                _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If

        End With

    End Sub

    ''' <summary>
    ''' Initialises the grid on first use, then reloads it through the DataBinder unless the screen
    ''' is initialised, the grid is not dirty and the cached grid data is still valid.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(
              ByVal sender As Object,
              ByVal e As System.EventArgs
    )

        With _cfg

            ' Initialisation has to come before the check below so the grid exists before IsDirty
            ' is read.
            If Not .Fields.Grid.IsInitialised Then .Fields.Grid.Initialise()
            If _cfg.IsInitialised AndAlso Not .Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then Return

            .DataBinder.Refresh_Grid()

        End With

    End Sub

    ''' <summary>
    ''' Dispatches on the button name from the clicked row; both known buttons open a details screen
    ''' keyed on the row's ProductionListID, and any other name does nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick(
              ByVal sender As Object,
              ByVal buttonName As String,
              ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow
    )

        With _cfg.Fields

            Select Case buttonName
                Case "GRID_EDITPRODUCTIONLISTBUTTON"
                    ' A row with no ProductionListID falls into the empty branch and opens
                    ' nothing.
                    If row.Value(Fields.Grid_Columns.ProductionListID) Is Nothing Then
                    Else
                        App.MainForm.OpenScreen(GetType(Screens.ProductionList.Details.Configuration), New Screens.ProductionList.Details.SpawnParameters With {
                            .ProductionListID = row.Value(Fields.Grid_Columns.ProductionListID)
                    }, False)
                    End If
                ' The return-to-stock details screen is also opened with the ProductionListID, not
                ' a separate ID.
                Case "GRID_EDITRETURNTOSTOCKLISTBUTTON"
                    If row.Value(Fields.Grid_Columns.ProductionListID) Is Nothing Then
                    Else
                        App.MainForm.OpenScreen(GetType(Screens.ReturnToStockList.Details.Configuration), New Screens.ReturnToStockList.Details.SpawnParameters With {
                            .ProductionListID = row.Value(Fields.Grid_Columns.ProductionListID)
                    }, False)
                    End If

            End Select

        End With

    End Sub

    ''' <summary>
    ''' Drops the cached grid data, marks the filter as applied, then refreshes; the flag is set
    ''' before Refresh so the refresh sees the filter as clicked.
    ''' </summary>
    Public Sub FilterButton_Click(
              ByVal sender As Object,
              ByVal e As System.EventArgs
    )

        With _cfg.Fields

            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()

        End With

    End Sub

    ''' <summary>
    ''' Drops the cached grid data, replaces the spawn parameters with new defaults and puts every
    ''' filter control back to its starting state before refreshing with the filter marked as not
    ''' clicked.
    ''' </summary>
    Public Sub ClearFilterButton_Click(
              ByVal sender As Object,
              ByVal e As System.EventArgs
    )

        With _cfg.Fields

            Grid_DATA.CacheItem = Nothing
            _cfg.SpawnParameters = New SpawnParameters

            .ProductionListTypeIDFilterComboBox.SelectedValue = Nothing

            .ClientIDFilterComboBox.SelectedValue = Nothing

            .JobIDFilterComboBox.SelectedValue = Nothing

            ' The unconfirmed filter is reset to checked rather than cleared, so a cleared filter
            ' still shows unconfirmed lists.
            .IsUnconfirmedFilterCheckBox.IsChecked = True

            .DateFromFilterDatePicker.Value = Nothing
            .DateToFilterDatePicker.Value = Nothing

            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()

        End With

    End Sub

    ''' <summary>
    ''' Collapses the filter panel, then moves focus to the first control of the content panel so
    ''' keyboard focus does not stay in the hidden panel.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(
              ByVal sender As Object,
              ByVal e As System.EventArgs
    )

        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

        ' Expects the content panel to be a TableLayoutPanel with at least one child; otherwise
        ' DirectCast or Item(0) throws.
        _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls.Item(0), True)

    End Sub

    ''' <summary>
    ''' Expands the filter panel and moves focus to the first filter control.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(
              ByVal sender As Object,
              ByVal e As System.EventArgs
    )

        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

        _cfg.SelectFirstFilter()

    End Sub

    ''' <summary>
    ''' The filter change handlers share one pattern: set the Filter button's modal permission from
    ''' Filters_IsValid, drop the cached grid data, and once the screen is initialised reset the
    ''' clicked flag and hide the content panel until the user filters again.
    ''' </summary>
    Public Sub ProductionListTypeIDFilterComboBox_SelectedValueChanged(
              ByVal sender As Object,
              ByVal e As EventArgs
    )

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing

                ' While the screen is still initialising, changes to filter values leave the
                ' clicked flag and the content panel as they are.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch Ex As Common.Structures.ScreenDataException

            ' A ScreenDataException carries its own error type, parameter text and user message,
            ' which pass straight through to the abort.
            _cfg.SetAbortAndClose(Ex.ErrorType, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)

        Catch Ex As Exception

            ' Any other exception becomes a ScreenUnhandledError, with the stack trace passed as
            ' the parameter text.
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, Ex.Message, Ex.StackTrace)

        Finally
            ' Runs on success and failure alike, so an abort flag already set on the configuration
            ' is also reported here.
            If _cfg.IsAbortAndClose Then App.MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' Besides the shared pattern, fills the job filter from the chosen client: the job selection
    ''' is cleared first, then the job list for that client is loaded, or the job filter is emptied
    ''' and disabled when no client is selected.
    ''' </summary>
    Public Sub ClientIDFilterComboBox_SelectedValueChanged(
              ByVal sender As Object,
              ByVal e As EventArgs
    )

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                .JobIDFilterComboBox.SelectedValue = Nothing

                If .ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.JobID_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.Get(.ClientIDFilterComboBox.SelectedValue, True)
                    ' A failed job list load is raised as a ScreenDataException, which the catch
                    ' below turns into an abort and close.
                    If Not FILTER_PANEL_DATA.JobID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.JobID_CACHEITEM, False)
                    ' Events are suppressed while the job combo box is filled, so loading its
                    ' items does not fire the job filter handlers.
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                    .JobIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobID_CACHEITEM.Data, Common.DAL.Silos.Job_SimpleList.Fields.JOBID, Common.DAL.Silos.Job_SimpleList.Fields.JOBFULLNAME)
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                    ' The job filter is enabled through its dependency permission only after a
                    ' client has supplied a job list.
                    .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .JobIDFilterComboBox.Clear()
                    ' With no client selected, the job filter is emptied and disabled.
                    .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch Ex As Common.Structures.ScreenDataException

            _cfg.SetAbortAndClose(Ex.ErrorType, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)

        Catch Ex As Exception

            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, Ex.Message, Ex.StackTrace)

        Finally
            If _cfg.IsAbortAndClose Then App.MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' Follows the shared filter change pattern for the job filter.
    ''' </summary>
    Public Sub JobIDFilterComboBox_SelectedValueChanged(
              ByVal sender As Object,
              ByVal e As EventArgs
    )

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch Ex As Common.Structures.ScreenDataException

            _cfg.SetAbortAndClose(Ex.ErrorType, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)

        Catch Ex As Exception

            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, Ex.Message, Ex.StackTrace)

        Finally
            If _cfg.IsAbortAndClose Then App.MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' Follows the shared filter change pattern for the unconfirmed check box.
    ''' </summary>
    Public Sub IsUnconfirmedFilterCheckBox_ToggleStateChanged(
              ByVal sender As Object,
              ByVal e As EventArgs
    )

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch Ex As Common.Structures.ScreenDataException

            _cfg.SetAbortAndClose(Ex.ErrorType, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)

        Catch Ex As Exception

            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, Ex.Message, Ex.StackTrace)

        Finally
            If _cfg.IsAbortAndClose Then App.MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' Follows the shared filter change pattern for the start date.
    ''' </summary>
    Public Sub DateFromFilterDatePicker_ValueChanged(
              ByVal sender As Object,
              ByVal e As EventArgs
    )

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch Ex As Common.Structures.ScreenDataException

            _cfg.SetAbortAndClose(Ex.ErrorType, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)

        Catch Ex As Exception

            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, Ex.Message, Ex.StackTrace)

        Finally
            If _cfg.IsAbortAndClose Then App.MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' Follows the shared filter change pattern for the end date.
    ''' </summary>
    Public Sub DateToFilterDatePicker_ValueChanged(
              ByVal sender As Object,
              ByVal e As EventArgs
    )

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch Ex As Common.Structures.ScreenDataException

            _cfg.SetAbortAndClose(Ex.ErrorType, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)

        Catch Ex As Exception

            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, Ex.Message, Ex.StackTrace)

        Finally
            If _cfg.IsAbortAndClose Then App.MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' When focus leaves the start date, a value outside the picker's range is reported and
    ''' cleared; with a MinValue of 1 March 2020, the message reads "before the minimum date
    ''' (01/03/2020)".
    ''' </summary>
    Public Sub DateFromFilterDatePicker_Leave(
        ByVal sender As Object,
        ByVal e As EventArgs
    )

        With _cfg.Fields
            ' The minimum check runs first, so a value cleared here reaches the maximum check as
            ' Nothing.
            If .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
                Helpers.MessageBoxHelper.ShowOK(String.Format("* Date From is before the minimum date ({0:dd/MM/yyyy})", .DateFromFilterDatePicker.MinValue), False)
                .DateFromFilterDatePicker.Value = Nothing
            End If
            If .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
                Helpers.MessageBoxHelper.ShowOK(String.Format("* Date From is after the maximum date ({0:dd/MM/yyyy})", .DateFromFilterDatePicker.MaxValue), False)
                .DateFromFilterDatePicker.Value = Nothing
            End If
        End With

    End Sub

    ''' <summary>
    ''' Applies the same range check to the end date picker, showing its own minimum or maximum in
    ''' the message before clearing the value.
    ''' </summary>
    Public Sub DateToFilterDatePicker_Leave(
        ByVal sender As Object,
        ByVal e As EventArgs
    )

        With _cfg.Fields
            If .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
                Helpers.MessageBoxHelper.ShowOK(String.Format("* Date To is before the minimum date ({0:dd/MM/yyyy})", .DateToFilterDatePicker.MinValue), False)
                .DateToFilterDatePicker.Value = Nothing
            End If
            If .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
                Helpers.MessageBoxHelper.ShowOK(String.Format("* Date To is after the maximum date ({0:dd/MM/yyyy})", .DateToFilterDatePicker.MaxValue), False)
                .DateToFilterDatePicker.Value = Nothing
            End If
        End With

    End Sub

End Class
End Namespace
