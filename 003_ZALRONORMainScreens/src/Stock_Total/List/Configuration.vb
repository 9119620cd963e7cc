' Screen configuration for the Total Stock list. It owns the screen's Fields, DataBinder,
' BusinessLogic, Controller and View, each built with a reference back to this object. Initialise
' creates the missing parts and the view. ShowScreen clears the cached filter and grid data with
' events suppressed, runs Refresh and only then marks the screen initialised. Refresh is the
' central step: it reloads filters when needed, decides whether content shows from filter validity
' and IsFilterButtonClicked, and refreshes the selected tab. It then sets focus and the filter
' panel state, and any error ends in an abort-and-close.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Screens.Stock_Total
Imports ZALRONOR.Common.Screens.Stock_Total.List

Namespace Stock_Total.List
    Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' IsFilterButtonClicked starts True, so the first Refresh shows content as soon as the
        ''' filters are valid, without pressing Filter.
        ''' </summary>
        Public Sub New()
            Me.IsInitialised = False
            Me.IsFilterButtonClicked = True
        End Sub

        Public Property IsInitialised As Boolean

        Public Property IsFilterButtonClicked As Boolean

        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' Returns the content panel typed as Object, so the SelectNextControl call below on it is
        ''' late-bound.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            End Get
        End Property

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

        ''' <summary>
        ''' Shadows the base Fields and casts the base _fields to this screen's Fields type.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields() As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        ''' <summary>
        ''' IsInitialised is reset so filter-control events raised during setup do not hide content.
        ''' Each part is created only if missing, so a repeated Initialise reuses the existing
        ''' objects.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            Me.IsInitialised = False
            ClearAbortAndClose()
            ScreenTitle = "Total Stock"
            Try
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                Me.Fields.Tabs.SelectDefaultTab()
                _view.Initialise()

            Catch ex As ScreenDataException
                SetAbortAndClose(CType(ex.ErrorType, Int32), ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Applies permissions to both tabs and all four filter controls.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .GridTab.ControlPermissions.ApplyPermissionType()
                .ReportTab.ControlPermissions.ApplyPermissionType()

                'FILTERS
                .ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
                .HasUnAllocatedStockFilterCheckBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Event handlers are suppressed while the cached filter and grid data and the grid are
        ''' cleared. Refresh then runs with IsInitialised still False, which forces the main filters
        ''' to reload; IsInitialised is set True only after that.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            Me.Fields.Tabs.SuspendDrawing()

            Settings.WFSV.IsSuppressEvents = True
            FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProductID_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing

            Me.Fields.Grid.Clear()
            Settings.WFSV.IsSuppressEvents = False

            Me.Refresh()
            Me.IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                Me.Fields.Tabs.SuspendDrawing()

                ' The main filters are reloaded if the screen is not yet initialised, the binder
                ' is dirty or the cached filter panel data is invalid.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' Invalid filters always hide content and return to the default tab. Valid filters
                ' show content only if Filter was clicked; after ClearFilterButton_Click, for
                ' example, the flag is False and content stays hidden.
                If Not _dataBinder.Filters_IsValid() Then
                    IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)
                Else
                    IsContentShowing = IsFilterButtonClicked
                End If
                SetContentPanelVisibility(IsContentShowing)

                ' Only the selected tab is loaded, and only while content is showing.
                Select Case Me.Fields.Tabs.SelectedTab
                    Case "Grid"
                        If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    Case "Report"
                        If IsContentShowing Then
                            _dataBinder.ReportTab_BindReport()

                            _view.DisplayReportReportPanel()
                        End If
                End Select

                'RESET FILTER PANEL SCROLL
                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' The filter panel auto-collapses only when content is showing and the
                ' auto-collapse setting is on; otherwise it is expanded.
                If IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If
                Me.Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                SetAbortAndClose(CType(ex.ErrorType, Int32), ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try
        End Sub
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectNext()
            End If
        End Sub
        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectPrevious()
            End If
        End Sub

        ''' <summary>
        ''' Focuses and selects InitialControl when one is set; otherwise focus goes to the first
        ''' filter.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then InitialControl.Focus()
            If InitialControl IsNot Nothing Then InitialControl.Select() Else SelectFirstFilter()
        End Sub

        Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' The search starts after the collapse button in the expanded filter panel, moving
            ' forward over tab stops with wrap, so it lands on the next tab stop after that
            ' button.
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        ''' <summary>
        ''' Returns without change if the dock has no content panel. The collapse button is enabled
        ''' only while content is visible.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Me.Fields
                Dim instance As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If instance Is Nothing Then
                    Return
                End If

                instance.Visible = isVisible

                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

            End With
        End Sub


    End Class

End Namespace
