' Handles user actions on the stocktake list screen: opening the editor dialog and the details
' screen, keyboard shortcuts, filter panel buttons and filter value changes. Every handler works
' through the Configuration held in _cfg, reading its Fields and DataBinder and ending in
' Configuration.Refresh or SetContentPanelVisibility to redraw. The filter handlers clear
' Grid_DATA.CacheItem before a filter-driven refresh. IsFilterButtonClicked tells Refresh whether
' to show the grid: the filter button sets it, while clearing or editing filters resets it. The
' filter change handlers turn any exception into an abort-and-close of the screen.
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.Structures

Namespace Stocktake.List
    Public Class BusinessLogic


        '/--------------------------------------------------------------------------------/
        Private ReadOnly _cfg As Configuration

        '/--------------------------------------------------------------------------------/
        Public Sub New(config As Configuration)
            ' Stores the owning Configuration. Configuration.Initialise creates this object once
            ' and passes itself, so every handler acts on that screen's state.
            _cfg = config
        End Sub

        '/--------------------------------------------------------------------------------/
        '/  Screen Function   
        '/--------------------------------------------------------------------------------/

        '/--------------------------------------------------------------------------------/
        '/  Structure Functions   
        '/--------------------------------------------------------------------------------/
        Public Sub ADDSTOCKTAKEBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Opens the stocktake editor as a modal dialog and passes the list's current
                ' LocationIDFilter as the dialog's LocationID.
                Dim rv As RalnoRo.WinForms.Layout.Screens.ScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters() With {.LocationID = _cfg.Fields.LocationIDFilter})
                ' The list reloads when the dialog closes with anything but Cancel, or when it
                ' reports a row version validation. Example: OK gives a refresh; Cancel with no
                ' validation gives none; Cancel with a validation still refreshes.
                If rv.Result <> DialogResult.Cancel OrElse rv.HasRowVersionValidation Then
                    _cfg.Refresh()
                End If
                ' After a cancel, focus returns to the first filter. When a refresh ran, Refresh
                ' has already set focus through SelectInitialControl.
                If rv.Result = DialogResult.Cancel Then
                    _cfg.SelectFirstFilter()
                End If
            End With
        End Sub


        '/--------------------------------------------------------------------------------/
        '/  Control Functions   
        '/--------------------------------------------------------------------------------/


        '/   All Tabs   
        '/--------------------------------------------------------------------------------/
        Public Sub KeyDown(e As KeyEventArgs)
            With _cfg
                ' F11 is swallowed here, so none of the other shortcut checks run for it.
                If e.KeyCode = Keys.F11 Then
                Else

                    ' Alt+C returns before any other shortcut is tested.
                    If e.Alt And e.KeyCode = Keys.C Then
                        Exit Sub
                    End If

                    ' F4 highlights whichever filter panel button applies. A zero-width expanded
                    ' filter column means the panel is collapsed, so the expand button is
                    ' highlighted; otherwise the collapse button is.
                    If e.KeyCode = Keys.F4 Then
                        If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If

                    ElseIf e.Alt And e.KeyCode = Keys.F Then
                        ' Alt+F runs the filter only while the filter button is enabled, a state
                        ' the value-change handlers set from Filters_IsValid. Focus moves to the
                        ' button first, as a real click would.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                            CType(.Fields.FilterPanelFilterButton, Control).Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.L Then
                        ' Alt+L selects the clear button and clears the filters with no permission
                        ' check.
                        CType(.Fields.FilterPanelClearButton, Control).Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                End If
            End With
        End Sub


        '/   Grid Tab   
        '/--------------------------------------------------------------------------------/
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            With _cfg
                ' The grid is initialised lazily on the first refresh of this tab.
                If Not .Fields.Grid.IsInitialised Then
                    .Fields.Grid.Initialise()
                End If

                ' Grid data reloads unless three things all hold: the screen is initialised, the
                ' grid is not dirty, and Grid_DATA is valid. Example: during ShowScreen's first
                ' Refresh, IsInitialised is False, so the grid always loads. Later, with a clean
                ' grid and valid data, the reload is skipped.
                If Not (.IsInitialised AndAlso Not .Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid() Then
                    .DataBinder.Refresh_Grid()
                End If
            End With
        End Sub

        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ' Only the edit button name is handled; any other button name does nothing.
                Select Case buttonName
                    Case "GRID_EDITSTOCKTAKEBUTTON"
                        ' A row with no StocktakeID opens nothing.
                        If row.Value(Fields.Grid_Columns.StocktakeID) Is Nothing Then
                            Exit Sub
                        End If
                        ' Opens the stocktake details screen for the row's ID, cast to a nullable
                        ' Integer.
                        RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters() With {.StocktakeID = DirectCast(row.Value(Fields.Grid_Columns.StocktakeID), Integer?)}, False)

                End Select
            End With
        End Sub

        '/--------------------------------------------------------------------------------/
        Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ' A double-click acts as the edit button when that button is enabled, or when it
                ' is invisible but neither a data action nor modal. Example: a Disabled button
                ' blocks the open, while an Invisible button that is not modal and not a data
                ' action still lets the row open.
                If Fields.Grid_Columns.EditStockTakeButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled _
            OrElse (Fields.Grid_Columns.EditStockTakeButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible _
            AndAlso (Not Fields.Grid_Columns.EditStockTakeButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditStockTakeButton.ControlPermissions.IsModal)) Then
                    ' Routes through Grid_ButtonClick so the same StocktakeID check applies.
                    Grid_ButtonClick(sender, "GRID_EDITSTOCKTAKEBUTTON", row)
                End If
            End With
        End Sub

        '/--------------------------------------------------------------------------------/
        '/   Filter Panel   
        '/--------------------------------------------------------------------------------/
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            With _cfg
                ' Cached grid data is dropped so that Refresh works from the current filters.
                Grid_DATA.CacheItem = Nothing
                ' Marks the filter as applied. Configuration.Refresh shows content only when this
                ' is True and the filters are valid.
                .IsFilterButtonClicked = True
                .Refresh()
            End With
        End Sub

        '/--------------------------------------------------------------------------------/
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With _cfg
                With .Fields

                    'Must clear the cache to stop the filters being reset from populating the grid
                    Grid_DATA.CacheItem = Nothing

                    ' Reset all the filters and other variables
                    _cfg.SpawnParameters = New SpawnParameters()
                    .DateFromFilterDatePicker.Value = Nothing
                    .DateToFilterDatePicker.Value = Nothing
                    .IsUnconfirmedFilterCheckBox.IsChecked = True
                    ' After a clear, the location filter holds the depot value rather than no
                    ' value.
                    .LocationIDFilter = ZALRONOR.Common.DAL.Constants.Enums.Location.ZALRONORDepot

                    ' With the flag False, the Refresh below hides the content panel even though
                    ' the reset filters may be valid, so the grid waits for a new filter click.
                    _cfg.IsFilterButtonClicked = False
                End With
                .Refresh()
            End With
        End Sub

        '/--------------------------------------------------------------------------------/
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            ' Collapses the filter panel, then moves focus forward from the first control of the
            ' content panel. The content panel must hold at least one control for Controls(0) to
            ' succeed.
            RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls(0), True)
        End Sub

        '/--------------------------------------------------------------------------------/
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            ' Expands the filter panel and puts focus on its first filter.
            RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        '/--------------------------------------------------------------------------------/
        Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Check and Disable the Filter Button if required fields are missing.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    ' Must Reset Cache here
                    Grid_DATA.CacheItem = Nothing
                    ' Only close screen if screen is initialised
                    ' This stops on Screen Initialised for triggering the display of the screen.
                    If _cfg.IsInitialised Then
                        ' Editing a filter un-applies it: the flag drops and the content panel is
                        ' hidden until the filter is run again.
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException carries its own error type, parameter text and user
                ' message. Any other exception is reported as an unhandled screen error with its
                ' stack trace.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                ' Runs after both success and failure. Only an abort flag that is set triggers the
                ' critical-error handling for this screen.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        '/--------------------------------------------------------------------------------/
        Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            ' Follows the same steps as the From date handler: revalidate the filter button, drop
            ' the cached grid data and, once the screen is initialised, hide the content.
            Try
                With _cfg.Fields
                    ' Check and Disable the Filter Button if required fields are missing.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    ' Must Reset Cache here
                    Grid_DATA.CacheItem = Nothing
                    ' Only close screen if screen is initialised
                    ' This stops on Screen Initialised for triggering the display of the screen.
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
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        '/--------------------------------------------------------------------------------/
        Public Sub IsUnconfirmedFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            ' Toggling the unconfirmed filter follows the same steps as the date handlers, so any
            ' filter change hides the displayed grid until the filter is reapplied.
            Try
                With _cfg.Fields
                    ' Check and Disable the Filter Button if required fields are missing.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    ' Must Reset Cache here
                    Grid_DATA.CacheItem = Nothing
                    ' Only close screen if screen is initialised
                    ' This stops on Screen Initialised for triggering the display of the screen.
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
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        '/--------------------------------------------------------------------------------/
        Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' A value outside the picker's MinValue to MaxValue range is reported and cleared.
                ' Example: with MinValue 01/01/2000, an entered 31/12/1999 shows the minimum-date
                ' message and sets Value to Nothing. The maximum check below then skips, because
                ' Value is Nothing.
                If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("* From Date is before the minimum date ({0:dd/MM/yyyy})", .DateFromFilterDatePicker.MinValue), False)
                    .DateFromFilterDatePicker.Value = Nothing
                End If

                ' This check runs after the minimum test, so at most one message appears for each
                ' leave.
                If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("* From Date is after the maximum date ({0:dd/MM/yyyy})", .DateFromFilterDatePicker.MaxValue), False)
                    .DateFromFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub

        '/--------------------------------------------------------------------------------/
        Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' The To date gets the same range checks and clearing as the From date.
                If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("* To Date is before the minimum date ({0:dd/MM/yyyy})", .DateToFilterDatePicker.MinValue), False)
                    .DateToFilterDatePicker.Value = Nothing
                End If

                If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("* To Date is after the maximum date ({0:dd/MM/yyyy})", .DateToFilterDatePicker.MaxValue), False)
                    .DateToFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub

    End Class

End Namespace
