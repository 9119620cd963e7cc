' Sets up and drives the job list screen. Initialise builds the screen's helper objects around
' this instance. ShowScreen clears cached filter and grid data and then calls Refresh. Refresh
' uses the filter state to decide whether the content panel is shown and which tab's content is
' reloaded. Fields, DataBinder, BusinessLogic, Controller and View each receive this instance and
' reach one another through its properties, so the screen state they share is held here. Any
' exception raised inside Initialise or Refresh becomes an abort-and-close state, and
' MainForm.ScreenCriticalError is then called from the Finally block.
Option Explicit On
Option Infer Off

Imports ZALRONOR.Main.Screens.Job.List
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Layout

Namespace Job.List

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration
        'ZALRONOR.Main.Screens.Job.List.Configuration - In Gen screens, we can assume ZALRONOR.Main.Screens as base
        Private _view As View = Nothing
        ''' <summary>
        ''' Each helper object is created only when its field is Nothing, so it is built on the
        ''' first Initialise and reused on later calls.
        ''' </summary>
        Private _dataBinder As DataBinder = Nothing
        Private _businessLogic As BusinessLogic = Nothing
        Private _controller As Controller = Nothing

        '----------------------------------------------------------------------------------------------------------------
        'Functional Variables
        '----------------------------------------------------------------------------------------------------------------
        Public Property IsInitialised As Boolean = False
        ''' <summary>
        ''' Starts True, so the first Refresh with valid filters shows the content without the
        ''' Filter button being pressed.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = True
        Public Property SpawnParameters As SpawnParameters
        '----------------------------------------------------------------------------------------------------------------
        'Access Properties
        '----------------------------------------------------------------------------------------------------------------
        Friend ReadOnly Property Screen As Object
            Get
                ' Typed Object, so SelectNextControl below binds late to whatever the content
                ' panel lookup returns.
                Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic As BusinessLogic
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
        ''' Returns the base _fields field cast to this screen's Fields type. It is Nothing until
        ''' Initialise creates it.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields() As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property
        '----------------------------------------------------------------------------------------------------------------
        'Main screen workflow
        '----------------------------------------------------------------------------------------------------------------
        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            ' The cast and the title assignment run before the Try, so an exception here does not
            ' go through the abort path.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            ' Cleared so that the Refresh run from ShowScreen always re-reads the main filters.
            Me.IsInitialised = False

            'First entry point for a job
            Me.ClearAbortAndClose()

            Me.ScreenTitle = "Jobs"

            Try

                ' Order matters: Controller's constructor subscribes BusinessLogic methods to
                ' Fields events, so both must exist before it. Building Controller only once keeps
                ' every handler from being attached twice.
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

                Me.Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()

            Catch ex As Common.Structures.ScreenDataException
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                ' The flag was cleared at the start, so it is set here only when something inside
                ' the Try, including either Catch block, called SetAbortAndClose.
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Applies permissions to the add button, both tabs and every filter control that
        ''' Controller wires up. A new filter needs an entry both here and in Controller.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields
                .AddJobButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
                .ReportTab.ControlPermissions.ApplyPermissionType()


                .ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ClientContactIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .JobNoFilterTextBox.ControlPermissions.ApplyPermissionType()
                .JobByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .JobStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .QuoteIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .ChassisNoFilterTextBox.ControlPermissions.ApplyPermissionType()
                .PORefFilterTextBox.ControlPermissions.ApplyPermissionType()
                .ProductionYearFilterTextBox.ControlPermissions.ApplyPermissionType()
                .CabTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .BuildTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .EndClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .StartDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .StartDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .CompletionDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .CompletionDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .QuoteNoFilterTextBox.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        Public Overrides Sub ShowScreen()

            Me.Fields.Tabs.SuspendDrawing()
            ' The cached combo-box filter items and the grid are reset while WFSV.IsSuppressEvents
            ' is set. The flag is cleared again before Refresh, so Refresh runs without
            ' suppression.
            WFSV.IsSuppressEvents = True

            'ADD FILTER CLEARS FROM Filters Class:
            FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ClientContactID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.JobByUID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.JobStatusID_CACHEITEM = Nothing

            FILTER_PANEL_DATA.CabTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.BuildTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.EndClientID_CACHEITEM = Nothing
            'ADD GRID CLEAR FROM GRID DATA CLASS:
            Grid_DATA.CacheItem = Nothing
            'ADD GRID CLEAR:
            Me.Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False
            ' Refresh runs while IsInitialised is still False, so it re-reads the main filters.
            ' The flag is set only afterwards.
            Me.Refresh()

            Me.IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                Me.Fields.Tabs.SuspendDrawing()
                ' The main filters are re-read unless the screen is initialised, the binder is not
                ' dirty and the filter panel data is valid. Example: IsInitialised True, IsDirty
                ' False and IsValid True skips the reload. IsDirty True, or IsInitialised False as
                ' in the call from ShowScreen, forces it.
                If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' Invalid filters hide the content and fall back to the default tab. Valid filters
                ' show the content only when IsFilterButtonClicked is set.
                If _dataBinder.Filters_IsValid = False Then
                    Me.IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)
                Else
                    Me.IsContentShowing = Me.IsFilterButtonClicked
                End If

                SetContentPanelVisibility(Me.IsContentShowing)

                ' Data is loaded only for the selected tab and only while content is showing. A
                ' tab named anything other than Grid or Report loads nothing.
                Select Case Me.Fields.Tabs.SelectedTab
                    Case "Grid"
                        If Me.IsContentShowing Then
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If
                    Case "Report"
                        If Me.IsContentShowing Then
                            _dataBinder.ReportTab_BindReport()
                            _view.DisplayReportReportPanel()
                        End If
                End Select

                Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                Me.SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' The filter panel collapses only when content is showing and auto-collapse is on.
                ' Otherwise it is expanded.
                If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
                Else
                    RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
                End If
                Me.Fields.Tabs.ResumeDrawing()
            Catch ex As Common.Structures.ScreenDataException
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                ' Unlike Initialise, Refresh does not clear the abort flag first, so an abort that
                ' is already pending is also reported here.
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            ' Needs Initialise to have run, because _view is Nothing until then.
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub
        '----------------------------------------------------------------------------------------------------------------
        'Tab Control
        '----------------------------------------------------------------------------------------------------------------
        Public Overrides Sub SelectNext()
            ' Before Initialise has created Fields, tab navigation does nothing.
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
            ' When no initial control is set, focus falls back to the first filter control.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                'Add additional select logic here if the screen has no Initial Control
                SelectFirstFilter()
            End If
        End Sub

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Focus moves among tab-stop controls inside the content panel, searching nested
            ' containers and wrapping from the last control back to the first.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' The search starts at the collapse button, so focus lands on the first tab-stop
            ' control after it in the expanded filter panel, wrapping round if none follows.
            CType(Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        '----------------------------------------------------------------------------------------------------------------
        'Content Panel Visibility
        '----------------------------------------------------------------------------------------------------------------
        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Me.Fields
                ' If the content panel is not found, neither its visibility nor the collapse
                ' button's permission changes.
                Dim l As LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If l Is Nothing Then Exit Sub
                l.Visible = isVisible
                ' The collapse button is enabled only while the content is visible. While the
                ' content is hidden it is system-disabled, so that button cannot collapse the
                ' filter panel.
                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.SystemEnabledUserEnabled
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.SystemDisabled
                End If
            End With
        End Sub
    End Class

End Namespace
