' Runs a stock list screen with a filter panel and two tabs, "Grid" and "Report". Initialise
' builds the Fields, DataBinder, BusinessLogic, Controller and View helpers, handing each this
' configuration, then selects the default tab and initialises the view. ShowScreen clears the
' cached filter lists and grid data, calls Refresh, and only then sets IsInitialised. Refresh
' reloads the filters when needed, decides whether the content panel shows, and fills the selected
' tab. Initialise and Refresh both turn any exception into the abort-and-close state and report it
' through MainForm.ScreenCriticalError.
Option Explicit On
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports System.ComponentModel

Namespace Stock_Manage.List

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        ''' <summary>
        ''' Stays False until the first ShowScreen finishes. While it is False,
        ''' DataBinder.RefreshMainFilters resets the filter values and applies the spawn values.
        ''' </summary>
        Public Property IsInitialised As Boolean = False
        ''' <summary>
        ''' Starts True, so the content shows on the first Refresh when the filters are valid.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = True
        Public Property SpawnParameters() As SpawnParameters

        Friend ReadOnly Property Screen() As Object
            Get
                ' Typed as Object, so the SelectNextControl call in SelectNextControl is resolved
                ' against this panel at run time.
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

        Friend ReadOnly Property Fields() As Fields
            Get
                Return _fields
            End Get
        End Property

        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

            ' This runs before the Try, so a failed cast leaves the method directly instead of
            ' going through SetAbortAndClose.
            Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
            Me.IsInitialised = False

            ' Clears any earlier failure, so the Finally block reports only a failure raised in
            ' this call.
            Me.ClearAbortAndClose()
            Me.ScreenTitle = "Manage Stock"

            Try

                ' Each helper is created only when it is null, so calling Initialise again reuses
                ' the existing instances and their state.
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If

                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If

                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If

                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If

                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()

            Catch ex As ScreenDataException
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' The Finally runs after either Catch, so a failure recorded by SetAbortAndClose
                ' is handed to the main form exactly once.
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields
                .AddStock_AddButton.ControlPermissions.ApplyPermissionType()

                .GridTab.ControlPermissions.ApplyPermissionType()
                .ReportTab.ControlPermissions.ApplyPermissionType()

                .StockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        Public Overrides Sub ShowScreen()

            ' Drawing stays suspended through Refresh, whose successful path calls ResumeDrawing.
            Me.Fields.Tabs.SuspendDrawing()
            WFSV.IsSuppressEvents = True

            ' These values are cleared with WFSV.IsSuppressEvents set, so the list and grid data
            ' are dropped before Refresh reloads them.
            FILTER_PANEL_DATA.StockLocationID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProductID_CACHEITEM = Nothing

            Grid_DATA.CacheItem = Nothing
            Me.Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False

            Me.Refresh()

            ' This is set after Refresh, so that first Refresh still sees IsInitialised False,
            ' resets the filters and applies the spawn values.
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try
                Me.Fields.Tabs.SuspendDrawing()

                ' The filters are reloaded unless all three hold: the screen is initialised, the
                ' binder is not dirty, and FILTER_PANEL_DATA is valid. For example, initialised,
                ' not dirty and valid skips the reload, while a first call (IsInitialised False)
                ' always reloads.
                If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' Invalid filters hide the content and return to the default tab. Valid filters
                ' show the content only when IsFilterButtonClicked is set.
                If Not _dataBinder.Filters_IsValid() Then
                    IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)
                Else
                    IsContentShowing = IsFilterButtonClicked
                End If

                SetContentPanelVisibility(IsContentShowing)

                ' Only the "Grid" and "Report" tab names load data, and only while the content is
                ' showing. Any other tab name loads nothing here.
                Select Case Me.Fields.Tabs.SelectedTab
                    Case "Grid"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If
                    Case "Report"
                        If IsContentShowing Then
                            _dataBinder.ReportTab_BindReport()
                            _view.DisplayReportReportPanel()
                        End If
                End Select

                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                Me.SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' The filter panel collapses only when content is showing and the auto-collapse
                ' setting is on. Every other case expands it.
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

                Me.Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' The null checks let this run before Initialise has created Fields.
        ''' </summary>
        Public Overrides Sub SelectNext()
            If Me.Fields IsNot Nothing Then
                If Me.Fields.Tabs IsNot Nothing Then
                    Me.Fields.Tabs.SelectNext
                End If
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If Me.Fields IsNot Nothing Then
                If Me.Fields.Tabs IsNot Nothing Then
                    Me.Fields.Tabs.SelectPrevious
                End If
            End If
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' When no initial control is set, focus goes to the first filter instead.
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' With wrap set, tabbing past the last tab stop returns to the first, and nested
            ' panels are included.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' The search starts from the collapse button, so focus lands on the first tab stop
            ' after it in the expanded filter panel.
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

            With Me.Fields

                Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

                ' If the content panel is not found, the method exits and the collapse button's
                ' permission is left unchanged.
                If contentPanel Is Nothing Then
                    Exit Sub
                End If

                contentPanel.Visible = isVisible

                ' The collapse button is enabled only while the content is visible and is hidden
                ' otherwise.
                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                End If

            End With

        End Sub

    End Class

End Namespace
