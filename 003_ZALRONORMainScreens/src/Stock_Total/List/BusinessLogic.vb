' Handles the user actions on the Total Stock list screen: keyboard shortcuts, tab changes, grid
' row buttons, the filter panel buttons and edits to the filter controls. Every handler works
' through the Configuration held in _cfg and leaves display decisions to _cfg.Refresh. The
' handlers only set state before calling it: they clear Grid_DATA.CacheItem, flip
' IsFilterButtonClicked and reset filter values. The four filter-control handlers follow one
' pattern. They re-check filter validity to enable or disable the Filter button, drop the grid
' cache and, once the screen is initialised, hide the content panel until Filter is pressed again.
' Errors in them are turned into an abort-and-close of the screen.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Screens.Stock_Total
Imports ZALRONOR.Common.Screens.Stock_Total.List
Imports ZALRONOR.Common.BusinessLogic
Imports ZALRONOR.Common.Structures

Namespace Stock_Total.List
    ''' <summary>
    ''' Configuration.Initialise creates one instance per screen configuration, and
    ''' Configuration.KeyDown and Refresh call into it.
    ''' </summary>
    Public Class BusinessLogic
        ''' <summary>
        ''' Owning screen configuration; every flag, field and helper this class touches is reached
        ''' through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub


        Friend Sub TabChanged(sender As Object, e As EventArgs)
            ' A full Refresh picks what to load from Tabs.SelectedTab, so switching tabs loads the
            ' newly selected tab's content.
            _cfg.Refresh()
        End Sub

#Region " Form Events "
        ''' <summary>
        ''' Each recognised key returns straight after its own action. F11 and Alt+C return at once
        ''' and do nothing in this method.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            With _cfg
                If e.KeyCode = Keys.F11 Then
                    Return
                End If

                'ALT-C - CLOSE
                If e.Alt And e.KeyCode = Keys.C Then
                    Return
                End If

                'F4 - EXPAND/COLLAPSE FILTER PANEL
                If e.KeyCode = Keys.F4 Then
                    ' A zero-width expanded filter column means the panel is collapsed, so F4 acts
                    ' on the expand button; otherwise it acts on the collapse button.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel( _
                     RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If

                    Return
                End If

                'F - FILTER
                If e.Alt And e.KeyCode = Keys.F Then
                    ' Alt+F runs the filter only when the Filter button's current permission is
                    ' Enabled, mirroring what a click would allow. The filter-control handlers
                    ' below set that permission from Filters_IsValid.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelFilterButton.Select()
                        ' _cfg.BusinessLogic is the instance Configuration created, so this calls
                        ' the same object's click handler with no sender or event args.
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Return
                End If

                'L - CLEAR FILTER
                If e.Alt And e.KeyCode = Keys.L Then
                    ' Alt+L clears the filters with no permission check.
                    .Fields.FilterPanelClearButton.Select()
                    .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    Return
                End If
            End With
        End Sub
#End Region

#Region " Tab Events "
        ''' <summary>
        ''' Called by Configuration.Refresh when the Grid tab is selected and content is showing.
        ''' The grid is initialised on first use. The reload is skipped only when the screen is
        ''' initialised, the grid is not dirty and Grid_DATA reports valid data; otherwise the
        ''' binder rebuilds the grid.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            With _cfg.Fields
                If Not .Grid.IsInitialised Then .Grid.Initialise()

                If _cfg.IsInitialised AndAlso Not .Grid.IsDirty Then
                    If Grid_DATA.IsValid() Then
                        Return
                    End If
                End If
                _cfg.DataBinder.Refresh_Grid()
            End With
        End Sub
#End Region

#Region " Grid Events "
        ''' <summary>
        ''' The dispatch keys on the button name. Each case opens another screen for the clicked
        ''' row's product, passing ProductID and ProductTypeID as nullable integers. Rows with no
        ''' ProductID open nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, ByVal buttonName As String, ByVal row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_VIEWSTOCK_MANAGEBUTTON"
                        If row.Value(.Grid_Columns.ProductID) Is Nothing Then
                            Return
                        End If
                        Dim manageParams As New Stock_Manage.List.SpawnParameters
                        manageParams.ProductID = DirectCast(row.Value(.Grid_Columns.ProductID), Integer?)
                        manageParams.ProductTypeID = DirectCast(row.Value(.Grid_Columns.ProductTypeID), Integer?)
                        App.MainForm.OpenScreen(GetType(Stock_Manage.List.Configuration), manageParams, False)

                    Case "GRID_VIEWSTOCK_MOVEMENTBUTTON"
                        If row.Value(.Grid_Columns.ProductID) Is Nothing Then
                            Return
                        End If

                        Dim movementParams As New Stock_Movement.List.SpawnParameters
                        ' Only the movement screen is told to show current movements.
                        movementParams.IsCurrent = True
                        movementParams.ProductID = DirectCast(row.Value(.Grid_Columns.ProductID), Integer?)
                        movementParams.ProductTypeID = DirectCast(row.Value(.Grid_Columns.ProductTypeID), Integer?)
                        App.MainForm.OpenScreen(GetType(Stock_Movement.List.Configuration), movementParams, False)
                    Case "GRID_VIEWSTOCKALLOCATION_AVAILABLEBUTTON"
                        If row.Value(.Grid_Columns.ProductID) Is Nothing Then
                            Return
                        End If
                        Dim allocationParams As New StockAllocation_Available.List.SpawnParameters
                        allocationParams.ProductID = DirectCast(row.Value(.Grid_Columns.ProductID), Integer?)
                        allocationParams.ProductTypeID = DirectCast(row.Value(.Grid_Columns.ProductTypeID), Integer?)
                        App.MainForm.OpenScreen(GetType(StockAllocation_Available.List.Configuration), allocationParams, False)

                End Select
            End With
        End Sub
#End Region

#Region " Filter Events "
        ''' <summary>
        ''' The cache is dropped so the grid reloads with the current filters. IsFilterButtonClicked
        ''' lets Refresh show the content panel, but only if the filters are valid.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing

                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Resets the spawn parameters and every filter to its default: no product type, product or
        ''' search text, unallocated-stock unchecked and location set to the depot.
        ''' IsFilterButtonClicked is cleared so the following Refresh hides the content panel.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing

                _cfg.SpawnParameters = New SpawnParameters

                .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                .ProductIDFilterComboBox.SelectedValue = Nothing
                .DBSearchTextFilterTextBox.Value = Nothing
                .HasUnAllocatedStockFilterCheckBox.IsChecked = New Boolean?(False)
                .LocationIDFilter = ZALRONOR.Common.DAL.Constants.Enums.Location.ZALRONORDepot
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub
        ''' <summary>
        ''' After collapsing, focus moves to the next tab stop after the first control of the
        ''' content panel, so that panel must hold at least one control.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

            _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0), True)
        End Sub

        ''' <summary>
        ''' After expanding, focus goes to the first filter control.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

            _cfg.SelectFirstFilter()
        End Sub
#End Region

#Region " Filter Control Events "
        ''' <summary>
        ''' Besides the shared filter pattern, a change of product type rebuilds the product list
        ''' for the chosen type.
        ''' </summary>
        Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' The product selection is cleared first so a product chosen under the
                    ' previous type is not kept.
                    .ProductIDFilterComboBox.SelectedValue = Nothing
                    If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        ' If the product list fails to load, a ScreenDataException is raised and
                        ' the screen aborts through the catch below.
                        FILTER_PANEL_DATA.ProductID_CACHEITEM = Helpers.RENNONOR.DataLayer.Product_SimpleList.[Get](False, .ProductTypeIDFilterComboBox.SelectedValue)
                        If Not FILTER_PANEL_DATA.ProductID_CACHEITEM.Success Then
                            Throw New ScreenDataException(FILTER_PANEL_DATA.ProductID_CACHEITEM, False)
                        Else
                            ' Settings.WFSV.IsSuppressEvents is set around Initialize while the
                            ' product combo is repopulated.
                            Settings.WFSV.IsSuppressEvents = True
                            .ProductIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductID_CACHEITEM.Data, Product_SimpleList.Fields.PRODUCTID, Product_SimpleList.Fields.PRODUCTNAMEANDCODE)
                            Settings.WFSV.IsSuppressEvents = False
                        End If

                        .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        ' With no type chosen, the product combo is emptied and made read-only; it
                        ' becomes editable only once a type is selected.
                        .ProductIDFilterComboBox.Clear()
                        .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing

                    ' While the screen is still initialising, filter changes do not hide content.
                    ' Afterwards, any change hides it and clears IsFilterButtonClicked, so results
                    ' for old filters stay hidden until Filter is pressed.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException
                ' A ScreenDataException supplies its own error type and texts; any other exception
                ' is reported as ScreenUnhandledError with its stack trace.
                _cfg.SetAbortAndClose(CType(ex.ErrorType, Int32), ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

            Finally
                ' The check sits in Finally so either catch path ends in the critical-error
                ' handling.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Same pattern as the product type handler, without any list reload.
        ''' </summary>
        Public Sub ProductIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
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
                _cfg.SetAbortAndClose(CType(ex.ErrorType, Int32), ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Runs on each text change, so filter validity and content visibility are updated on every
        ''' keystroke.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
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
                _cfg.SetAbortAndClose(CType(ex.ErrorType, Int32), ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Same pattern, run whenever the unallocated-stock check box changes state.
        ''' </summary>
        Public Sub HasUnAllocatedStockFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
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
                _cfg.SetAbortAndClose(CType(ex.ErrorType, Int32), ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try
        End Sub
#End Region

    End Class
End Namespace
