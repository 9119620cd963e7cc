' Drives the timesheet list screen: it builds the screen's helper objects, shows and refreshes
' content, and handles focus and navigation. Initialise creates the fields, custom methods, data
' binder, business logic, controller and view, each given this configuration, and creates each
' only when it does not already exist. ShowScreen clears the cached filter and grid lookup items
' and the grid while events are suppressed. It then calls Refresh and sets IsInitialised only
' after that. Refresh decides whether to reload the filters and whether content may show, then
' updates the selected tab. Any failure marks the screen to abort and close and reports a critical
' error to the main form.
Imports System.Windows.Forms
Imports RalnoRo.WinForms
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports ZALRONOR.Main.Screens.Shared
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Constants
Imports ZALRONOR.Common.Enumerations
Imports RalnoRo.WinForms.Settings
Imports System.Collections.Generic

Namespace Timesheet.List
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Dim _view As View
        Dim _dataBinder As DataBinder
        Dim _businessLogic As BusinessLogic
        Dim _controller As Controller
        Dim _customMethods As CustomMethods

        ''' <summary>
        ''' Stays False until ShowScreen's first Refresh has finished, so that first Refresh always
        ''' reloads the main filters.
        ''' </summary>
        Public Property IsInitialised As Boolean = False
        ''' <summary>
        ''' Starts True, so content can show on the first valid refresh without a filter click.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = True

        Public Property SpawnParameters As SpawnParameters

        Friend Property CustomMethodResult As ICustomMethodResult

#Region " Properties "

        ''' <summary>
        ''' Returns the content panel of this screen's window, which SelectNextControl uses as the
        ''' container for tab-order navigation.
        ''' </summary>
        Friend ReadOnly Property Screen()
            Get
                Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property

        Friend ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region

#Region " Core "

        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

            Me.SpawnParameters = spawnParameters

            Me.IsInitialised = False
            ' Clears any abort flag left from an earlier run, so the Finally block only reacts to
            ' failures raised during this call.
            MyBase.ClearAbortAndClose()

            MyBase.ScreenTitle = "Timesheets"

            Try

                ' Fields is created first and BusinessLogic before Controller, because the
                ' Controller constructor reads both to attach its handlers; View is created last.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                _customMethods.Initialise()

                ' Selects the default tab before the view is initialised.
                Me.Fields.Tabs.SelectDefaultTab()

                _view.Initialise()

            Catch ex As ScreenDataException

                ' A ScreenDataException carries its own error type and user message, while any
                ' other exception is recorded as an unhandled screen error with its stack trace.
                MyBase.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                MyBase.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

            Finally

                If MyBase.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields
                .GridTab.ControlPermissions.ApplyPermissionType()
                .GridSaveButton.ControlPermissions.ApplyPermissionType()
                .ReportTab.ControlPermissions.ApplyPermissionType()

                .TeamMemberUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .JobIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ItemTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()

                .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        Public Overrides Sub ShowScreen()

            Me.Fields.Tabs.SuspendDrawing()

            ' Suppresses events so that clearing the caches and the grid does not fire change
            ' handlers.
            WFSV.IsSuppressEvents = True

            Timesheet.List.FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = Nothing
            Timesheet.List.FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
            Timesheet.List.FILTER_PANEL_DATA.JobID_CACHEITEM = Nothing
            Timesheet.List.FILTER_PANEL_DATA.ItemTypeID_CACHEITEM = Nothing

            Timesheet.List.Grid_DATA.CacheItem = Nothing

            Timesheet.List.Grid_DATA.TeamMemberUID_CACHEITEM = Nothing
            Timesheet.List.Grid_DATA.ClientID_CACHEITEM = Nothing
            Timesheet.List.Grid_DATA.JobID_CACHEITEM = Nothing
            Timesheet.List.Grid_DATA.ItemTypeID_CACHEITEM = Nothing

            Me.Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False

            Refresh()

            Me.IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try

                Me.Fields.Tabs.SuspendDrawing()

                ' Filters reload when the screen is not initialised, when the binder is dirty, or
                ' when the filter panel data is invalid. For example, with the screen initialised,
                ' the binder clean and the filters valid, the reload is skipped.
                If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' Invalid filters hide the content and return to the default tab. Otherwise
                ' content shows only if the filter button flag is set.
                If Not _dataBinder.Filters_IsValid() Then
                    MyBase.IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)
                Else
                    MyBase.IsContentShowing = Me.IsFilterButtonClicked
                End If

                SetContentPanelVisibility(MyBase.IsContentShowing)

                'General Actions & Exposure to Indifidual Screens
                Select Case Me.Fields.Tabs.SelectedTab

                    ' The grid reloads only while content is showing, but its control permissions
                    ' are refreshed in every case.
                    Case "Grid"
                        If MyBase.IsContentShowing Then
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If

                        _businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)

                    Case "Report"
                        If MyBase.IsContentShowing Then
                            _dataBinder.ReportTab_BindReport()
                            _view.DisplayReportReportPanel()
                        End If

                End Select

                MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

                ' The filter panel collapses only when content is showing and auto-collapse is
                ' enabled. Otherwise it expands.
                If MyBase.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(MyBase.IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(MyBase.IsContentShowing)
                End If

                Me.Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException

                MyBase.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                MyBase.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

            Finally

                ' On failure, clears both dirty flags and re-applies grid permissions before
                ' reporting the critical error, so unsaved-change state does not linger.
                If MyBase.IsAbortAndClose Then
                    _dataBinder.IsDirty = False
                    Me.Fields.Grid.IsDirty = False
                    _businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try

        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

#End Region

#Region " Methods "

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
        End Sub

        ''' <summary>
        ''' Focuses the base class's initial control if one is set, and otherwise moves to the first
        ''' filter control.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()

            If MyBase.InitialControl IsNot Nothing Then
                MyBase.InitialControl.Focus()
                MyBase.InitialControl.Select()
            Else
                SelectFirstFilter()
            End If

        End Sub

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' Moves focus to the control after the collapse button inside the expanded filter
            ' panel, going forward, tab stops only, nested, with wrap.
            CType(MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        ''' <summary>
        ''' Does nothing if the main form's dock has no content panel.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Me.Fields

                Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

                If contentPanel Is Nothing Then Exit Sub

                contentPanel.Visible = isVisible

                ' While content is visible, the collapse button gets Full permission; while it is
                ' hidden, it gets Execute.
                If isVisible Then .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Full Else .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Execute

            End With
        End Sub

#End Region

    End Class

End Namespace
