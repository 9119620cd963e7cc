' Drives the stock allocation list screen through its life cycle. Initialise builds Fields,
' DataBinder, BusinessLogic, Controller and View, each handed this configuration. ShowScreen
' empties the cached filter and grid data and then calls Refresh. Refresh asks DataBinder to
' reload the filters when needed, uses Filters_IsValid and IsFilterButtonClicked to decide whether
' the content panel shows, and loads the Grid tab through BusinessLogic. Errors in Initialise and
' Refresh go to SetAbortAndClose, and the Finally block then reports the screen to
' MainForm.ScreenCriticalError.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Constants.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Layout.Panels

Namespace StockAllocation_Available.List
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration
#Region " Declarations "
        ''' <summary>
        ''' Each of these is created once by Initialise and kept when Initialise runs again, because
        ''' every creation there is guarded by an Is Nothing check.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ' Standard Initialise Properties
        Public property IsInitialised As Boolean = False
        ''' <summary>
        ''' Starts True, so once the filters are valid Refresh shows the content straight away,
        ''' since it copies this flag into IsContentShowing.
        ''' </summary>
        Public property IsFilterButtonClicked As Boolean = True

        ' Configuration Special Properties
        Public Property SpawnParameters As SpawnParameters

        ' External controls/components commonly used by this configuration
        Friend ReadOnly Property Screen As Object
            Get
                ' Typed as Object, so the SelectNextControl call made on it in SelectNextControl
                ' is resolved late, at run time, against whatever panel FindPanelById returns.
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            End Get
        End Property

        ' Logic / User Interface
        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                Return Me._businessLogic
            End Get
        End Property
        Friend ReadOnly Property DataBinder As DataBinder
            Get
                Return Me._dataBinder
            End Get
        End Property
        Friend ReadOnly Property Fields As Fields
            Get
                ' Casts the base class's _fields to this screen's Fields type. It is Nothing until
                ' Initialise has created it.
                Return DirectCast(Me._fields, Fields)
            End Get
        End Property

#End Region

#Region " Code "

        ''' <summary>Initialise this Screen (bring to life)</summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            ' Stored first because RefreshMainFilters reads SpawnParameters.HasSpawnCallValue to
            ' preselect the product type and product on the first load.
            Me.SpawnParameters = spawnParameters

            ' Do not mark as initialised at this point or this Screen may not always return to a functional state.
            Me.IsInitialised = False

            ' Clears any earlier abort state so that the Finally check below reacts only to
            ' failures raised in this call.
            Me.ClearAbortAndClose()

            ' Set Screen Title
            Me.ScreenTitle = "Stock Allocation"

            Try
                ' Note: Initialisation order IS important

                '  Fields
                If Me._fields Is Nothing Then Me._fields = New Fields(Me)

                ' Logic's and User Interface
                If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
                ' Must come before the Controller, because the Controller constructor subscribes
                ' to handlers on config.BusinessLogic and controls on config.Fields. Reordering
                ' these lines would leave those references Nothing.
                If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
                If Me._controller Is Nothing Then Me._controller = New Controller(Me)
                If Me._view Is Nothing Then Me._view = New View(Me)

                ' Initialise Tabs
                Me.Fields.Tabs.SelectDefaultTab(True)

                ' Initialise Screen Control Objects
                Me._view.Initialise()
            Catch e As ScreenDataException
                ' ScreenDataException is what DataBinder throws when a data layer result is
                ' unsuccessful, and it carries the error type, parameter text and user message.
                Me.SetAbortAndClose(e.ErrorType, e.Message, e.ParameterText, e.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' Runs after either Catch block, so any abort recorded during initialisation is
                ' passed on as a critical screen error.
                If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        ''' <summary>Apply any Initial Permissions</summary>
        Public Overrides Sub ApplyInitialPermissions()
            ' Applies the permission type to the grid tab and to each of the five filter controls.
            With Me.Fields
                ' Grid
                .GridTab.ControlPermissions.ApplyPermissionType()
                ' Filters Panel
                .ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .JobIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>ShowScreen; means reset top level screen components (i.e. sections, VISIBLE etc)</summary>
        Public Overrides Sub ShowScreen()
            ' Drawing and events stay suspended while the caches are cleared and the grid is
            ' emptied, so that clearing does not set off control handlers.
            Me.Fields.Tabs.SuspendDrawing()
            WFSV.IsSuppressEvents = True
            '--------------------------------------------------------
            'forces all data to be reloaded
            '--------------------------------------------------------
            FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
            ' With every cache item set to Nothing, the next Refresh fetches each list again.
            FILTER_PANEL_DATA.ProductID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.JobID_CACHEITEM = Nothing

            Grid_DATA.CacheItem = Nothing

            Me.Fields.Grid.Clear()
            WFSV.IsSuppressEvents = False
            '--------------------------------------------------------
            Me.Refresh()
            ' Set only after Refresh, so the first Refresh takes the not-initialised path. On that
            ' path RefreshMainFilters clears the filters and applies the spawn values.
            Me.IsInitialised = True
        End Sub

        ''' <summary>Refresh the user interface to match the latest data</summary>
        Public Overrides Sub Refresh()
            ' The filters are reloaded unless the screen is initialised, not dirty and
            ' FILTER_PANEL_DATA.IsValid holds. Example: initialised True, IsDirty False and
            ' IsValid True gives Not(True) OrElse False, which is False, so the reload is skipped.
            ' IsDirty True makes it True, so the filters reload.
            Try
                '--------------------------------------------------------
                Me.Fields.Tabs.SuspendDrawing()
                '--------------------------------------------------------
                '--------------------------------------------------------
                ' only refresh Filters Panel if necessary
                If Not (Me.IsInitialised AndAlso Not Me._dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                    ' only here if not initialised or filter list is changed else, do
                    Me._dataBinder.RefreshMainFilters()
                End If
                '--------------------------------------------------------
                '--------------------------------------------------------
                If Not Me._dataBinder.Filters_IsValid Then
                    ' With no product type selected, the content is hidden and the tabs go back to
                    ' the default tab.
                    Me.IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)
                Else
                    Me.IsContentShowing = Me.IsFilterButtonClicked
                End If
                '--------------------------------------------------------
                Me.SetContentPanelVisibility(Me.IsContentShowing)
                '--------------------------------------------------------
                Select Case Me.Fields.Tabs.SelectedTab
                    ' Only a tab named "Grid" loads data here. Any other selected tab loads
                    ' nothing.
                    Case "Grid"
                        '----------------------------------------------------------------------------------------------------
                        ' load/refresh the 'Grid' Tab (data for selected job number)
                        '----------------------------------------------------------------------------------------------------
                        If Me.IsContentShowing Then
                            ' The grid reloads only when the content panel is showing.
                            Me._businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If
                End Select
                '--------------------------------------------------------
                'Moved the focus from filter to content of the page
                Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
                ' Focus goes to InitialControl if one is set, otherwise to the first filter.
                Me.SelectInitialControl()
                ' The menu items are refreshed only while RENNONOR.IsRefreshMenuCount is set.
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
                '--------------------------------------------------------
                'SCROLLBAR Fix
                If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    ' The filter panel collapses only when content is showing and
                    ' WFSV.IsAutoCollapseFilterPanel is on. In every other case it is expanded.
                    App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
                End If
                '--------------------------------------------------------
                Me.Fields.Tabs.ResumeDrawing()
                '--------------------------------------------------------
            Catch e As ScreenDataException
                Me.SetAbortAndClose(e.ErrorType, e.Message, e.ParameterText, e.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            ' Uses _view, which Initialise creates, so Initialise must run before this is called.
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            ' Keystrokes are handled entirely by BusinessLogic.KeyDown.
            Me._businessLogic.KeyDown(key)
        End Sub

        ''' <summary>Select Next available standard tab</summary>
        Public Overrides Sub SelectNext()
            ' These guards let tab navigation be called before Initialise has created Fields and
            ' its Tabs without failing.
            If Me.Fields IsNot Nothing Then
                If Me.Fields.Tabs IsNot Nothing Then
                    Me.Fields.Tabs.SelectNext()
                End If
            End If
        End Sub
        ''' <summary>Select Previous available standard tab</summary>
        Public Overrides Sub SelectPrevious()
            If Me.Fields IsNot Nothing Then
                If Me.Fields.Tabs IsNot Nothing Then
                    Me.Fields.Tabs.SelectPrevious()
                End If
            End If
        End Sub
        ''' <summary>Select the initial control for this screen (called from Configuration.Refresh())</summary>
        Public Overrides Sub SelectInitialControl()
            ' InitialControl gets both Focus and Select. When it is Nothing, the first filter is
            ' selected instead.
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                Me.SelectFirstFilter()
            End If
        End Sub

        ''' <summary>Move focus to next visible/enabled control</summary>
        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Only tab-stop controls are visited, nested controls are included, and the search
            ' wraps from the last control back to the first.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
        ''' <summary>Select first filter control</summary>
        Friend Sub SelectFirstFilter()
            ' The search starts just after the collapse button inside the expanded filter panel,
            ' so the first tab-stop control after that button receives focus.
            DirectCast(Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        ''' <summary>Show or Hide Content Area Panels</summary>
        ''' <remarks>Affects Side Panels too</remarks>
        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Me.Fields
                ' The content panel is looked up through App.MainForm.ScreenDock. If it is
                ' missing, the method exits without changing the collapse button's permission.
                Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

                If contentPanel Is Nothing Then Exit Sub
                contentPanel.Visible = isVisible

                ' set modal permission type for control
                If isVisible Then
                    ' The collapse button is usable only while content is visible. Otherwise it is
                    ' hidden, so the filter panel cannot be collapsed while there is nothing to
                    ' show.
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                End If

            End With
        End Sub
#End Region
    End Class
End Namespace
