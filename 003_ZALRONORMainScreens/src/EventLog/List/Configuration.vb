' Drives the Event Log list screen. Initialise builds one Fields, DataBinder, BusinessLogic,
' Controller and View per instance, and hands each of them this object so they share its state.
' ShowScreen then clears the cached filter selections and the grid, and calls Refresh. Refresh
' reloads the main filters when needed, decides from the filter state whether the content panel is
' shown, refreshes the grid on the Grid tab, and collapses or expands the filter panel. Initialise
' and Refresh pass every exception to SetAbortAndClose, and once the abort flag is set they report
' the screen to MainForm.ScreenCriticalError.
Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Enumerations

Namespace EventLog.List

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' False from the start of Initialise until the end of ShowScreen, and while it is False
        ''' Refresh always reloads the main filters.
        ''' </summary>
        Public Property IsInitialised As Boolean = False
        ''' <summary>
        ''' Refresh copies this into IsContentShowing when the filters are valid, so its starting
        ''' value of True lets valid filters show content on the first Refresh.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = True
        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' Content panel of this screen's window; it is declared without a type, so it is Object
        ''' and callers use it late-bound.
        ''' </summary>
        Friend ReadOnly Property Screen
            Get
                Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property

        ''' <summary>
        ''' Hides the base Fields with this screen's Fields type by casting the shared _fields
        ''' field; it is Nothing until Initialise creates it.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

            ' This cast runs before the Try, so an ISpawnParameters of another type throws
            ' InvalidCastException straight to the caller.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            ' Cleared on every Initialise, including a second run on an existing instance,
            ' together with any earlier abort state.
            IsInitialised = False
            ClearAbortAndClose()
            ScreenTitle = "Event Log"

            Try
                ' Each part is created only once per instance, so a second Initialise keeps the
                ' existing objects and the Controller's event handlers are not attached twice.
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If

                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If

                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If

                ' The Controller must be built after Fields and BusinessLogic, because its
                ' constructor reads both to attach handlers.
                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If

                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                Me.Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()

            Catch ex As ScreenDataException
                ' Screen data errors keep their own error type, parameter text and user message.
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ErrorType.Exception, ex.Message, ex.StackTrace)

            Finally
                ' This runs on success too, but it reports only when one of the handlers above has
                ' set the abort flag.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Applies stored permission types to the grid tab and the seven filter inputs; the filter
        ''' panel buttons are not included here.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields
                .GridTab.ControlPermissions.ApplyPermissionType()
                .EventDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .FilterEventStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .SchedulerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ScheduleIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .JobIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .IsScheduledFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        Public Overrides Sub ShowScreen()

            Me.Fields.Tabs.SuspendDrawing()
            ' Events are suppressed only around the resets below and switched back on before
            ' Refresh, so the refresh itself runs with events live.
            WFSV.IsSuppressEvents = True

            ' Clear cache so that the Refresh Tab Permission
            ' does not refresh the grid for the wrong filter
            ' before the filters have a chance to change.
            FILTER_PANEL_DATA.FilterEventStatusID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.SchedulerID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ScheduleID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.JobID_CACHEITEM = Nothing
            ' The grid's cached data is dropped and the grid emptied, so rows from a previous
            ' filter are not shown.
            Grid_DATA.CacheItem = Nothing
            Me.Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False

            Me.Refresh()

            ' Set only after Refresh, so that Refresh still sees False and reloads the filters on
            ' this first showing.
            IsInitialised = True


        End Sub

        ''' <summary>
        ''' Reloads the filters when needed, sets content visibility, refreshes the selected tab,
        ''' and restores focus and the filter panel state.
        ''' </summary>
        Public Overrides Sub Refresh()

            Try
                Me.Fields.Tabs.SuspendDrawing()

                ' Equivalent to: not yet initialised, or the binder is dirty, or the filter panel
                ' data is invalid. For example, after ShowScreen has set IsInitialised, a clean
                ' binder with valid filters skips the reload.
                If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse
                     FILTER_PANEL_DATA.IsValid(Me.Fields) = False Then
                    _dataBinder.RefreshMainFilters()
                End If

                '*****************************
                'Check that we have a count of filters is greater than 0 to show the contentPanel 
                If _dataBinder.Filters_IsValid = False Then
                    ' Invalid filters always hide the content, whatever IsFilterButtonClicked
                    ' holds.
                    Me.IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)
                Else
                    Me.IsContentShowing = Me.IsFilterButtonClicked
                End If

                'Set the visibility of the contentPanel
                SetContentPanelVisibility(Me.IsContentShowing)
                '******************************

                Select Case Me.Fields.Tabs.SelectedTab
                    ' Only the Grid tab has a refresh here; any other selected tab is left as it
                    ' is, and the grid refreshes only while content is showing.
                    Case "Grid"
                        If Me.IsContentShowing Then
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If
                End Select

                Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                Me.SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' The filter panel collapses only when content is showing and auto-collapse is on;
                ' otherwise it is expanded.
                If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
                End If

                Me.Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ErrorType.Exception, ex.Message, ex.StackTrace)
            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' Guards against calls made before Initialise has created Fields and its Tabs.
        ''' </summary>
        Public Overrides Sub SelectNext()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
                Me.Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
                Me.Fields.Tabs.SelectPrevious()
            End If
        End Sub

        Public Overrides Sub SelectInitialControl()

            ' A control set as the base InitialControl takes priority; otherwise focus goes to the
            ' first filter.
            If MyBase.InitialControl IsNot Nothing Then
                MyBase.InitialControl.Focus()
                MyBase.InitialControl.Select()
                Exit Sub
            Else
                Me.SelectFirstFilter()
            End If

        End Sub

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Late-bound call through the untyped Screen property that moves focus to the next or
            ' previous tab-stop control in the content panel, including nested controls, wrapping
            ' at the ends.
            CType(Screen, Object).SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' Starting from the collapse button and moving forward with wrap, this focuses the
            ' first tab-stop control after it in the expanded filter panel.
            CType(Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(ctl:=Me.Fields.FilterPanelCollapseButton, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

            With Me.Fields

                ' The content panel is looked up on the main form's screen dock; if it is missing,
                ' the collapse button's permission is left unchanged.
                Dim layoutPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

                If layoutPanel Is Nothing Then
                    Exit Sub
                Else
                    layoutPanel.Visible = isVisible
                End If

                ' The collapse button is enabled while content is visible and hidden otherwise.
                If isVisible = True Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

            End With

        End Sub

    End Class

End Namespace
