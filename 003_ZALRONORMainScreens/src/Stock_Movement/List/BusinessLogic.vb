' Handles the events of a stock movement list screen: keyboard shortcuts, tab changes, the filter
' buttons, changes to each filter control, and range checks when leaving the date and number
' filters. Every handler works through the shared configuration object `_cfg`, which exposes the
' screen's controls (`Fields`), its `DataBinder`, and flags such as `IsInitialised`,
' `IsFilterButtonClicked` and `IsAbortAndClose`. A filter change does not requery. It clears the
' shared `Grid_DATA.CacheItem`, re-evaluates whether the Filter button may be used, and once the
' screen is initialised it resets the clicked flag and hides the content panel. The Filter and
' Clear buttons then set the clicked flag and call `_cfg.Refresh()`. `RefreshGrids_GridTab`
' reloads the grid through the `DataBinder` when the cached data or grid state calls for it.
' Unexpected failures in the change handlers set the abort flag, which the `Finally` block turns
' into a critical-error report.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Main.Screens.Stock_Movement.List.BusinessLogic
Imports RalnoRo.WinForms.Security

Namespace Stock_Movement.List

    ''' <summary>
    ''' Holds no state of its own besides the configuration reference. All control access, flags and
    ''' refresh calls go through that object, so one instance serves one screen.
    ''' </summary>
    Public Class BusinessLogic

#Region "Fields"

        ''' <summary>
        ''' Assigned once in the constructor. Every handler dereferences it without a null check, so
        ''' the constructor must receive a non-null configuration.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Keeps the given configuration for use by every handler. Nothing else is initialised
        ''' here.
        ''' </summary>
        Public Sub New(config As Configuration)

            _cfg = config

        End Sub

#End Region

#Region "Methods"

#Region "Events"

#Region "Tab and Screen"

        ''' <summary>
        ''' Switching tabs only asks the configuration to refresh. The sender and event arguments
        ''' are ignored.
        ''' </summary>
        Friend Sub TabChanged(sender As Object, e As EventArgs)

            _cfg.Refresh()

        End Sub

#End Region

#Region "KeyDown"

        ''' <summary>
        ''' Handles screen-level shortcuts: F4 toggles the filter panel, Alt+F runs the filter and
        ''' Alt+L clears it. F11 and Alt+C are left alone and return before any other check.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            With _cfg

                ' F11 is ignored here, so no other branch of this handler can react to it.
                If e.KeyCode = Keys.F11 Then Exit Sub

                ' `=` binds tighter than `And`, so this reads as Alt held and key C. The two
                ' Booleans are combined without short-circuiting, which gives the same result
                ' here.
                If e.Alt And e.KeyCode = Keys.C Then Exit Sub

                ' Expand/Collapse Filter Panel
                If e.KeyCode = Keys.F4 Then
                    ' A zero width on the expanded filter panel's layout column means the panel is
                    ' collapsed, so the Expand button is highlighted. Otherwise the Collapse
                    ' button is highlighted. Only the button is highlighted; its click handler is
                    ' not called from here.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                Else
                    ' Filter
                    If e.Alt And e.KeyCode = Keys.F Then
                        ' The shortcut honours the Filter button's current permission, so Alt+F
                        ' does nothing while the button is disabled, for example when
                        ' `Filters_IsValid` has failed in a change handler.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelFilterButton.Select()
                            ' Calls the click handler through the configuration's `BusinessLogic`
                            ' reference with `Nothing` arguments. This is safe because
                            ' `FilterButton_Click` never reads its sender or event arguments.
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                    Else
                        ' Clear Filter
                        If e.Alt And e.KeyCode = Keys.L Then
                            ' Unlike Alt+F, Alt+L does not check the Clear button's permission
                            ' before selecting it and running the clear.
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                    End If
                End If

            End With

        End Sub

#End Region

#Region "Grid"

        ''' <summary>
        ''' Initialises the grid on first use, then decides whether to reload. A reload happens when
        ''' the configuration is not yet initialised, the grid is dirty, or `Grid_DATA` reports
        ''' invalid data. Example: initialised = True, dirty = False, valid = True gives Not(True
        ''' AndAlso True) = False OrElse Not True = False, so there is no reload. If dirty = True
        ''' instead, Not(True AndAlso False) = True and the grid refreshes.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            ' `AndAlso`/`OrElse` short-circuit, so `Grid_DATA.IsValid()` is only evaluated when
            ' the first test is False, that is, when the screen is initialised and the grid is not
            ' dirty.
            If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid() Then _cfg.DataBinder.Refresh_Grid()

        End Sub

#End Region

#Region "Filter"

        ''' <summary>
        ''' Runs the current filter. The cached grid data is discarded and the clicked flag is
        ''' raised before the refresh, so the refresh runs with both already in place.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' Clear Cache Item
                Grid_DATA.CacheItem = Nothing

                ' IsFilterButtonClicked
                _cfg.IsFilterButtonClicked = True

                ' Must come after the flag and cache changes above. Refreshing first would run
                ' with the old flag value and any cached grid data.
                _cfg.Refresh()

            End With

        End Sub

        ''' <summary>
        ''' Restores every filter to its cleared state and refreshes. Unlike `FilterButton_Click`,
        ''' it leaves `IsFilterButtonClicked` False, so the refresh runs as if no filter had been
        ''' applied.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' Clear Cache Item
                Grid_DATA.CacheItem = Nothing

                ' Reset SpawnParameters
                _cfg.SpawnParameters = New SpawnParameters()

                ' Clear Filter Fields
                .StockLocationIDFilterComboBox.SelectedValue = Nothing
                ' The product type is cleared before the product.
                ' `ProductTypeIDFilterComboBox_SelectedValueChanged` also clears the product
                ' whenever it runs.
                .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                ' Cleared explicitly, so the product filter is emptied here without relying on the
                ' product type handler.
                .ProductIDFilterComboBox.SelectedValue = Nothing
                ' The last of the four combo-box filters reset to no selection.
                .MovementTypeIDFilterComboBox.SelectedValue = Nothing

                ' Both date bounds are cleared, so no date range applies after a clear.
                .DateFromFilterDatePicker.Value = Nothing
                .DateToFilterDatePicker.Value = Nothing

                ' The three number filters are cleared to `Nothing` rather than zero. The leave
                ' validators treat `Nothing` as "no value" and skip their range checks.
                .StockTakeNoFilterTextBox.Value = Nothing
                .ProductionListNoFilterTextBox.Value = Nothing
                .PurchaseOrderNoFilterTextBox.Value = Nothing

                ' Set IsCurrentFilterCheckBox Default
                .IsCurrentFilterCheckBox.IsChecked = True

                ' Set Locked Filters to Back to ClearFilter Defaults
                .LocationIDFilter = ZALRONOR.Common.DAL.Constants.Enums.Location.ZALRONORDepot


                ' Set IsFilterButtonClicked
                _cfg.IsFilterButtonClicked = False


                ' Refreshes after the flag has been set to False, unlike the Filter button, which
                ' refreshes with it True.
                _cfg.Refresh()

            End With

        End Sub

        ''' <summary>
        ''' Collapses the filter panel, then moves focus into the content area.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

            ' Passes whether content is currently showing, so the main form can collapse the panel
            ' accordingly.
            Call App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

            ' Starts the focus search from the content panel's first child. `Controls(0)` requires
            ' that panel to have at least one child control when this runs.
            _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls(0), True)

        End Sub

        ''' <summary>
        ''' Expands the filter panel and puts focus on the first filter control, so the user can
        ''' type straight away.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

            Call App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

            _cfg.SelectFirstFilter()

        End Sub

        ''' <summary>
        ''' The common filter-change pattern: re-check filter validity, clear the cached grid data,
        ''' and, once initialised, mark the filter as not applied and hide the content panel. This
        ''' keeps the grid from showing results that no longer match the filters.
        ''' </summary>
        Public Sub StockLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' The Filter button's modal permission follows `Filters_IsValid` after every
                    ' change. This is the same permission the Alt+F shortcut checks.
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    End If

                    ' Dropping the cached grid data here means a later refresh cannot reuse
                    ' results built from the old filter values.
                    Grid_DATA.CacheItem = Nothing

                    ' Skipped before initialisation, so values set while the screen loads neither
                    ' hide the content panel nor reset the clicked flag.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException

                ' A `ScreenDataException` supplies its own error type, parameter text and user
                ' message to the abort request.
                Call _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                ' Any other exception is recorded as `ScreenUnhandledError`, with the stack trace
                ' passed as the parameter text and no user message.
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally

                ' Runs after either catch. It also runs on the normal path, so an abort flag
                ' already set on the configuration is reported here too. The source location and
                ' method name are passed along with the configuration for the error report.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Movement\Stock_Movement.List\BusinessLogic.vb", "StockLocationIDFilterComboBox_SelectedValueChanged")

            End Try

        End Sub

        ''' <summary>
        ''' Follows the common pattern and also cascades to the product filter: the product list is
        ''' rebuilt for the chosen type, or cleared and made read-only when no type is selected.
        ''' </summary>
        Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    End If

                    ' The previous product is cleared first, so a product that belongs to the old
                    ' type cannot stay selected.
                    .ProductIDFilterComboBox.SelectedValue = Nothing

                    ' `SelectedValue` is nullable here. No value means no product type, and the
                    ' `Else` branch then leaves the product filter unusable.
                    If .ProductTypeIDFilterComboBox.SelectedValue.HasValue Then

                        ' ProductID (dependent on ProductTypeIDFilter)
                        FILTER_PANEL_DATA.ProductID_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(False, .ProductTypeIDFilterComboBox.SelectedValue)
                        ' A failed lookup is wrapped in a `ScreenDataException` from the cache
                        ' item. The first catch turns that into an abort request, and `Finally`
                        ' then reports it.
                        If Not FILTER_PANEL_DATA.ProductID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductID_CACHEITEM, False)

                        ' Events are suppressed while the product list is loaded. This keeps
                        ' control events from firing mid-initialisation, for example the product
                        ' change handler.
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                        ' Binds the fetched rows, using the product ID field as the value and the
                        ' combined name-and-code field as the display text.
                        .ProductIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductID_CACHEITEM.Data,
                            Silos.Product_SimpleList.Fields.PRODUCTID,
                            Silos.Product_SimpleList.Fields.PRODUCTNAMEANDCODE)
                        ' Events are switched back on as soon as the list is in place.
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

                        ' The product filter becomes editable only once a type is chosen and its
                        ' product list has loaded.
                        .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    Else
                        ' With no product type selected, the list is emptied and set to read-only,
                        ' so a product cannot be chosen without a type.
                        .ProductIDFilterComboBox.Clear()
                        .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If

                    ' Cleared after the product list work, so the cache is also invalidated when a
                    ' type change only clears the product.
                    Grid_DATA.CacheItem = Nothing

                    ' Same initialisation guard as in the other handlers. It also applies after
                    ' the product filter was rebuilt.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException

                ' Handles the lookup failure thrown above, as well as any other
                ' `ScreenDataException`.
                Call _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                ' Unexpected errors, including any raised while building the product list, become
                ' `ScreenUnhandledError`.
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally

                ' Reports the abort with this handler's name if either catch, or earlier code, set
                ' the flag.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Movement\Stock_Movement.List\BusinessLogic.vb", "ProductTypeIDFilterComboBox_SelectedValueChanged")

            End Try

        End Sub

        ''' <summary>
        ''' Product changes use only the common pattern, with no cascading to other filters.
        ''' </summary>
        Public Sub ProductIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' The Filter button is re-enabled or disabled after every product change.
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    End If

                    ' Invalidates cached grid data for the new product choice.
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException

                Call _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Movement\Stock_Movement.List\BusinessLogic.vb", "ProductIDFilterComboBox_SelectedValueChanged")

            End Try

        End Sub

        ''' <summary>
        ''' Movement type changes use only the common pattern.
        ''' </summary>
        Public Sub MovementTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' The filter validity check is re-run for the new movement type.
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    End If

                    ' Invalidates cached grid data after a movement type change.
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException

                Call _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Movement\Stock_Movement.List\BusinessLogic.vb", "MovementTypeIDFilterComboBox_SelectedValueChanged")

            End Try

        End Sub

        ''' <summary>
        ''' Applies the common pattern when the From date changes. Range checks on this field happen
        ''' later, in `DateFromFilterDatePicker_Leave`.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' Filter validity is re-evaluated on every From date change, which may disable
                    ' the Filter button.
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException

                Call _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Movement\Stock_Movement.List\BusinessLogic.vb", "DateFromFilterDatePicker_ValueChanged")

            End Try

        End Sub

        ''' <summary>
        ''' Applies the common pattern when the To date changes. Its range checks run in
        ''' `DateToFilterDatePicker_Leave`.
        ''' </summary>
        Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' Filter validity is re-evaluated on every To date change.
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException

                Call _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Movement\Stock_Movement.List\BusinessLogic.vb", "DateToFilterDatePicker_ValueChanged")

            End Try

        End Sub

        ''' <summary>
        ''' Runs the common pattern on each text change of the stock take number, so the cache is
        ''' cleared on every keystroke.
        ''' </summary>
        Public Sub StockTakeNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' Validity is checked on every keystroke, so the Filter button state can
                    ' change while the number is still being typed.
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException

                Call _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Movement\Stock_Movement.List\BusinessLogic.vb", "StockTakeNoFilterTextBox_TextChanged")

            End Try

        End Sub

        ''' <summary>
        ''' Runs the common pattern on each text change of the production list number.
        ''' </summary>
        Public Sub ProductionListNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' Validity is checked on every keystroke of this field.
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException

                Call _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Movement\Stock_Movement.List\BusinessLogic.vb", "ProductionListNoFilterTextBox_TextChanged")

            End Try

        End Sub

        ''' <summary>
        ''' Runs the common pattern on each text change of the purchase order number.
        ''' </summary>
        Public Sub PurchaseOrderNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' Validity is checked on every keystroke of this field.
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException

                Call _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Movement\Stock_Movement.List\BusinessLogic.vb", "PurchaseOrderNoFilterTextBox_TextChanged")

            End Try

        End Sub

        ''' <summary>
        ''' Runs the common pattern when the current-only checkbox toggles.
        ''' `ClearFilterButton_Click` sets this checkbox back to checked.
        ''' </summary>
        Public Sub IsCurrentFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' The validity check also covers the checkbox state through `Filters_IsValid`.
                    If Not _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException

                Call _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Movement\Stock_Movement.List\BusinessLogic.vb", "IsCurrentFilterCheckBox_ToggleStateChanged")

            End Try

        End Sub

#End Region

#End Region

#Region "Validation"

#Region "Filter"

        ''' <summary>
        ''' Checks the From date against the picker's own minimum and maximum when focus leaves. An
        ''' out-of-range date is cleared and the user is told the bound in dd/MM/yyyy form.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' Validate From Date is not before Min Date ; Reset From Date to Nothing ; Advise users via MessageBox
                If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
                    ' The message is shown before the value is cleared, so the user sees why the
                    ' date disappeared.
                    Call MessageBoxHelper.ShowOK(
                        String.Format("* From Date is before the minimum date ({0:dd/MM/yyyy})",
                        .DateFromFilterDatePicker.MinValue), False)
                    ' Once cleared, `HasValue` is False, so the maximum check below is skipped for
                    ' the same entry.
                    .DateFromFilterDatePicker.Value = Nothing
                End If

                ' Validate From Date is not after Max Date ; Reset From Date to Nothing ; Advise users via MessageBox
                If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
                    ' Only reached with a value that passed the minimum check or was never below
                    ' it.
                    Call MessageBoxHelper.ShowOK(
                        String.Format("* From Date is after the maximum date ({0:dd/MM/yyyy})",
                        .DateFromFilterDatePicker.MaxValue), False)
                    .DateFromFilterDatePicker.Value = Nothing
                End If

            End With

        End Sub

        ''' <summary>
        ''' Runs the same minimum and maximum checks for the To date, using that picker's own
        ''' bounds. It does not compare the To date with the From date.
        ''' </summary>
        Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' Validate To Date is not before Min Date ; Reset To Date to Nothing ; Advise users via MessageBox
                If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
                    ' The minimum bound is shown in the message before the date is cleared.
                    Call MessageBoxHelper.ShowOK(
                        String.Format("* To Date is before the minimum date ({0:dd/MM/yyyy})",
                        .DateToFilterDatePicker.MinValue), False)
                    .DateToFilterDatePicker.Value = Nothing
                End If

                ' Validate To Date is not after Max Date ; Reset To Date to Nothing ; Advise users via MessageBox
                If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
                    ' The maximum check is skipped if the minimum check already cleared the value.
                    Call MessageBoxHelper.ShowOK(
                        String.Format("* To Date is after the maximum date ({0:dd/MM/yyyy})",
                        .DateToFilterDatePicker.MaxValue), False)
                    .DateToFilterDatePicker.Value = Nothing
                End If

            End With

        End Sub

        ''' <summary>
        ''' Range-checks the stock take number when focus leaves. Example: with `MinValue` 1,
        ''' entering 0 shows "less than the minimum value (1)" and clears the box, so the maximum
        ''' check that follows sees `Nothing` and is skipped.
        ''' </summary>
        Public Sub StockTakeNoFilterTextBox_Leave(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' Validate To StockTakeNoFilter is not less than Min Value ; Reset StockTakeNoFilter to Nothing ; Advise user via MessageBox
                If .StockTakeNoFilterTextBox.Value IsNot Nothing AndAlso .StockTakeNoFilterTextBox.Value < .StockTakeNoFilterTextBox.MinValue Then
                    ' Warns before clearing, naming the minimum value.
                    Call MessageBoxHelper.ShowOK(
                        String.Format("* Stock Take No is less than the minimum value ({0})",
                        .StockTakeNoFilterTextBox.MinValue), False)
                    .StockTakeNoFilterTextBox.Value = Nothing
                End If

                ' Validate To StockTakeNoFilter is not greater than Max Value ; Reset StockTakeNoFilter to Nothing ; Advise user via MessageBox
                If .StockTakeNoFilterTextBox.Value IsNot Nothing AndAlso .StockTakeNoFilterTextBox.Value > .StockTakeNoFilterTextBox.MaxValue Then
                    ' Only reached with a value not already cleared by the minimum check.
                    Call MessageBoxHelper.ShowOK(
                        String.Format("* Stock Take No is greater than the maximum value ({0})",
                        .StockTakeNoFilterTextBox.MaxValue), False)
                    .StockTakeNoFilterTextBox.Value = Nothing
                End If

            End With

        End Sub

        ''' <summary>
        ''' Applies the same minimum-then-maximum checks to the production list number, clearing it
        ''' and warning when it falls outside the box's bounds.
        ''' </summary>
        Public Sub ProductionListNoFilterTextBox_Leave(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' Validate To ProductionListNoFilter is not less than Min Value ; Reset ProductionListNoFilter to Nothing ; Advise user via MessageBox
                If .ProductionListNoFilterTextBox.Value IsNot Nothing AndAlso .ProductionListNoFilterTextBox.Value < .ProductionListNoFilterTextBox.MinValue Then
                    ' Warns with the minimum value before clearing the entry.
                    Call MessageBoxHelper.ShowOK(
                        String.Format("* Production List No is less than the minimum value ({0})",
                        .ProductionListNoFilterTextBox.MinValue), False)
                    .ProductionListNoFilterTextBox.Value = Nothing
                End If

                ' Validate To ProductionListNoFilter is not greater than Max Value ; Reset ProductionListNoFilter to Nothing ; Advise user via MessageBox
                If .ProductionListNoFilterTextBox.Value IsNot Nothing AndAlso .ProductionListNoFilterTextBox.Value > .ProductionListNoFilterTextBox.MaxValue Then
                    ' Warns with the maximum value, then clears the entry.
                    Call MessageBoxHelper.ShowOK(
                        String.Format("* Production List No is greater than the maximum value ({0})",
                        .ProductionListNoFilterTextBox.MaxValue), False)
                    .ProductionListNoFilterTextBox.Value = Nothing
                End If

            End With

        End Sub

        ''' <summary>
        ''' Applies the same checks to the purchase order number. An empty box (`Nothing`) skips
        ''' both comparisons.
        ''' </summary>
        Public Sub PurchaseOrderNoFilterTextBox_Leave(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' Validate To PurchaseOrderNoFilter is not less than Min Value ; Reset PurchaseOrderNoFilter to Nothing ; Advise user via MessageBox
                If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then
                    ' Warns with the minimum value before the entry is cleared.
                    Call MessageBoxHelper.ShowOK(
                        String.Format("* Purchase Order is less than the minimum value ({0})",
                        .PurchaseOrderNoFilterTextBox.MinValue), False)
                    .PurchaseOrderNoFilterTextBox.Value = Nothing
                End If

                ' Validate To PurchaseOrderNoFilter is not greater than Max Value ; Reset PurchaseOrderNoFilter to Nothing ; Advise user via MessageBox
                If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then
                    ' Warns with the maximum value before the entry is cleared.
                    Call MessageBoxHelper.ShowOK(
                        String.Format("* Purchase Order is greater than the maximum value ({0})",
                        .PurchaseOrderNoFilterTextBox.MaxValue), False)
                    .PurchaseOrderNoFilterTextBox.Value = Nothing
                End If

            End With

        End Sub

#End Region

#End Region

#End Region

    End Class

End Namespace
