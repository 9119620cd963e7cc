Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace DBUser.List

    ''' <summary>
    ''' Screen configuration for the user list. It owns the fields, binder, logic, controller and
    ''' view, plus the flags that decide whether the content panel is shown.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region " FIELDS "

        ' Screen Fields
        Private _view As View

        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' Stays False until ShowScreen has finished its first Refresh. Refresh and the filter
        ''' handlers use it to tell first setup apart from later changes.
        ''' </summary>
        Public Property IsInitialised As Boolean = False
        ''' <summary>
        ''' Starts True, so a screen opened with valid filters shows data without the Filter button
        ''' being pressed. Filter edits set it back to False.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = True

#End Region

#Region " PROPERTIES "

        Public Property SpawnParameters As SpawnParameters ' Pass in and out, i.e to open the screen *and* to parse back any changes

        ''' <summary>
        ''' The content panel, used as the root when moving focus with SelectNextControl.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            End Get
        End Property

#End Region

#Region " BINDERS "

        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder() As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property

        Friend ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Initialise event
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            '
            Me.SpawnParameters = spawnParameters
            ' Initialise can run again on the same instance. The flags and abort state are reset
            ' each time, while the components below are built only once.
            IsInitialised = False
            ClearAbortAndClose()

            ScreenTitle = "Users"

            Try
                ' Create singletons via New 
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                ' The Controller reads Fields and BusinessLogic in its constructor, so it must be
                ' created after both.
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' Get PERMISSIONS from server for First Tab
                Fields.Tabs.SelectDefaultTab()
                ' The view is built only after the default tab is selected.
                _view.Initialise()
                '
            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        'Load Permissions for the Initial screen
        ''' <summary>
        ''' ApplyInitialPermissions event
        ''' - Applies ONLY INITIAL ButtonAction control permissions
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            '
            ' Load the PERMISSIONS for the Initial screen
            With Fields

                ' Add button for the Initial screen
                .AddDBUserButton.ControlPermissions.ApplyPermissionType()

                ' GRID
                ' First tab
                .GridTab.ControlPermissions.ApplyPermissionType

                ' REPORT
                .ReportTab.ControlPermissions.ApplyPermissionType

                ' SUPERFILTERS
                .UserRoleIDFilterComboBox.ControlPermissions.ApplyPermissionType()

                ' SUBFILTERS
                .IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        ''' <summary>
        ''' ShowScreen event
        ''' - Initialise and turn on FILTERS and REFRESH method
        ''' </summary>
        Public Overrides Sub ShowScreen()
            '
            Fields.Tabs.SuspendDrawing() ' To avoid a flicker of content image scrolling across the screen on refresh
            ' Reset PRE-SELECTED filter data
            WFSV.IsSuppressEvents = True
            ' Kill the FILTER_PANEL_DATA session var for the Screen in case it has been populated by the previous screen
            FILTER_PANEL_DATA.UserRoleID_CACHEITEM = Nothing

            ' GRIDS - Start afresh
            Grid_DATA.CacheItem = Nothing
            ' Events are suppressed around these resets so clearing filter and grid data does not
            ' trigger the filter-change handlers.
            Fields.Grid.Clear()
            WFSV.IsSuppressEvents = False
            Refresh()
            ' Set only after the first Refresh. While it is False, Refresh always reloads the main
            ' filter lists.
            IsInitialised = True
            Fields.Tabs.ResumeDrawing()
        End Sub

        ''' <summary>
        ''' Refresh event
        ''' </summary>
        Public Overrides Sub Refresh()
            '
            Try
                ' The main filter lists reload unless the screen is initialised, the binder is
                ' clean and the saved filter panel data still matches the fields.
                Fields.Tabs.SuspendDrawing()

                ' Maintain same Grid view if NO central filters are modified?
                If Not (IsInitialised AndAlso Not _dataBinder.IsDirty AndAlso FILTER_PANEL_DATA.IsValid(Fields)) Then
                    ' Refresh the CORE FILTER Populator cacheItems to take account of any additions / deletions / amendments from another client
                    ' Each client runs its own POPULATOR cacheItem for the FILTER ComboBoxes
                    ' e.g. IF deleting an ACTIVE record, there is no need to refresh the cross-application message queues
                    ' This does not impact on SUPERFILTER Selection
                    _dataBinder.RefreshMainFilters()
                End If

                ' FILTERS - disable
                ' If NO VALID super filters are selected so no new data has been called, then default to the LOOK UP tab with NO content
                ' i.e. prevent infinite recursion on Login based on DEFAULT settings -- see if a remember Me is chosen
                'Do NOT show any content until the FILTER button has been clicked
                'This prevents a search from happening automatically on invalid client side data entry
                'This is after "SUPER FILTERS"

                If _dataBinder.Filters_IsValid() = False Then
                    ' *** Disable the SCREEN if the SUPER FILTER is not set ***
                    IsContentShowing = False

                    ' If DATA is InValid
                    ' 1. Default to the LookUpTab, so the previous set of SUPER filter data is not loaded onto the screen
                    '    This prevents a search based on defaults, i.e. everything displayed
                    ' 2. The screen does NOT become available from the menu during LOGIN
                    Fields.Tabs.SelectDefaultTab(False)

                Else

                    ' If DATA is VALID
                    ' 1.  Super filters are valid so allow access to the screen on *cached* data ONLY if SHOW permission - this is set in Fields.vb
                    ' 2.  Note that this should also mimic the "Get" filter button operation
                    '     i.e. Make it a modal operation and supply all *and only valid* filters to the server
                    '     DON'T display any data ALLOW Filters to be entered
                    '     i.e. Disable the Filter button
                    '     Content disabled until "Get" filter button is activated
                    IsContentShowing = IsFilterButtonClicked ' Had to implement filterButtonClicked as was set to True when screen is opened on Selected / NOT Selected. WHY?

                End If

                ' Disable SCREEN from being accessed (menu or double-click from Grid) if the SUPER FILTER is NOT selected
                SetContentPanelVisibility(IsContentShowing)

                ' Only the selected tab loads data, and only while content is showing. The other
                ' tab loads when a tab change calls Refresh.
                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

                    Case "Report"
                        If IsContentShowing Then
                            _dataBinder.ReportTab_BindReport()
                            _view.DisplayReportReportPanel()
                        End If

                End Select

                ' Reset the SEARCH column offscreen scroll to ZERO
                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                ' Focus is set only after tab selection and panel visibility are final.
                SelectInitialControl()

                ' If Parameters requires an admin func refreshing
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

                ' Show filters if invalid
                ' Hide filters if valid ... as long as PARAMETER Setting is set
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    ' On valid data display, condense the FILTERS
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    ' On INVALID FILTER or WFSV.IsAutoCollapseFilterPanel = FALSE
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If
                Fields.Tabs.ResumeDrawing()
            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
            '
        End Sub

        ''' <summary>
        ''' GetScreenView event
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        ''' <summary>
        ''' KeyDown event for screen
        ''' </summary>
        ''' <param name="key"></param>
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' SelectNext event
        ''' </summary>
        Public Overrides Sub SelectNext()
            ' MOVE to next tab
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                ' This guard covers calls made before Initialise has built Fields.
                Fields.Tabs.SelectNext()
            End If
        End Sub

        ''' <summary>
        ''' SelectPrevious event
        ''' </summary>
        Public Overrides Sub SelectPrevious()
            ' MOVE to previous tab
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectPrevious()
            End If
        End Sub

        ''' <summary>
        ''' SelectInitialControl event
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                ' Without an initial control, focus falls back to the first filter.
                SelectFirstFilter()
            End If
        End Sub

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' Set focus to the first control on the Filters - either first filter control OR "X" (CollapseControl)
            ' Has to be done recursively as expanded filter panel contains both Filters and CollapseButton
            CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        ''' <summary>
        ''' Shows or Hides the Content Panel (zero columns if invalid)
        ''' </summary>
        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            '
            With Fields
                ' If the content panel is not docked, nothing changes, including the collapse
                ' button's permission.
                Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If contentPanel Is Nothing Then
                    Exit Sub
                End If
                contentPanel.Visible = isVisible
                ' If filters are invalid can only Close the filter panel
                If isVisible Then
                    ' The collapse button is enabled only while content shows, so the filters
                    ' cannot be collapsed over an empty screen.
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Show
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Disable
                End If
                '
            End With
        End Sub

    End Class
End Namespace
