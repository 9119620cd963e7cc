' Sets up the Production Pick Lists list screen. On the first Initialise it builds the field set,
' data binder, business logic, controller and view, and later calls reuse them. It then gives the
' screen framework the screen's layout, permissions, refresh, focus and key handling. Initialise
' must run before ShowScreen, Refresh or GetScreenView, because those use what it creates.
' ShowScreen clears the filter caches and the grid while events are suppressed, then Refresh
' reloads filters if needed, decides whether content shows and loads the grid tab. Exceptions in
' Initialise and Refresh become abort-and-close state, which is reported as a critical screen
' error.
Option Explicit On
Option Infer Off

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Main.Screens.FilterPanels
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security

Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Components
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Screens
Imports RalnoRo.WinForms.Settings
Namespace ProductionList.List
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Private Fields"
    ''' <summary>
    ''' These parts are created only when null in Initialise, so they are built once and kept for
    ''' the life of this configuration.
    ''' </summary>
    Dim _view As View
    Dim _dataBinder As DataBinder
    Dim _businessLogic As BusinessLogic
    Dim _controller As Controller
#End Region

    Public Sub New()
        IsInitialised = False
        ' Starting True means the first Refresh with valid filters shows content without waiting
        ' for a filter click.
        IsFilterButtonClicked = True
    End Sub

#Region "Properties"
    Public Property IsInitialised As Boolean
    Public Property IsFilterButtonClicked As Boolean
    Public Property SpawnParameters As SpawnParameters


    ''' <summary>
    ''' Typed as Object, so calls made on it, such as SelectNextControl below, are not checked at
    ''' compile time.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
        Get
            Return ScreenWindow.ScreenPanel.FindPanelById(
                    RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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

    ''' <summary>
    ''' Hides the base Fields by casting the base _fields to this screen's Fields type; it is
    ''' Nothing until Initialise has run.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property


#End Region

#Region "Initialisers, Refresh and Focus"

    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        ' This cast is outside the Try, so spawn parameters of another type throw instead of
        ' setting abort-and-close.
        Me.SpawnParameters = CType(spawnParameters, ZALRONOR.Main.Screens.ProductionList.List.SpawnParameters)
        ' Resetting this forces the next Refresh to reload the main filters.
        IsInitialised = False
        ClearAbortAndClose()

        ScreenTitle = "Production Pick Lists"

        Try
            If _fields Is Nothing Then
                _fields = New Fields(Me)
            End If
            ' The order matters: Controller's constructor wires events to Fields and
            ' BusinessLogic, so both must exist before it.
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            Fields.Tabs.SelectDefaultTab()
            _view.Initialise()

        Catch ex As Structures.ScreenDataException
            ' Screen data errors keep their own error type and user message; any other exception
            ' is logged as unhandled with its stack trace.
            SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            ' The Finally block runs on every path, so an abort set by either Catch is reported
            ' before the method returns.
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()

        With Fields
            .GridTab.ControlPermissions.ApplyPermissionType()
            .ProductionListTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .JobIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .IsUnconfirmedFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        Fields.Tabs.SuspendDrawing()
        ' Events are suppressed so that clearing caches and the grid does not fire the change
        ' handlers wired by Controller.
        WFSV.IsSuppressEvents = True
        FILTER_PANEL_DATA.ProductionListTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.JobID_CACHEITEM = Nothing
        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()
        WFSV.IsSuppressEvents = False
        ' IsInitialised is still False here, so this Refresh always reloads the main filters.
        Refresh()
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            Fields.Tabs.SuspendDrawing()

            'Main Filters and Cache
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse
                    Not FILTER_PANEL_DATA.IsValid(Fields) Then
                ' Reloads when the screen is not yet initialised, when the binder is dirty, or
                ' when the cached filter data no longer matches the fields.
                _dataBinder.RefreshMainFilters()
            End If

            If Not _dataBinder.Filters_IsValid() Then
                ' Invalid filters hide content and go back to the default tab. Valid filters show
                ' content only while IsFilterButtonClicked is True.
                IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)
            Else
                IsContentShowing = IsFilterButtonClicked
            End If

            SetContentPanelVisibility(IsContentShowing)

            ' Only the "Grid" tab loads data, and only when content is showing; any other tab name
            ' does nothing here.
            Select Case Fields.Tabs.SelectedTab

                Case "Grid"
                    If IsContentShowing Then BusinessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            End Select
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            ' The filter panel collapses only when content is showing and the auto-collapse
            ' setting is on; otherwise it expands.
            If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                MainForm.CollapseFilterPanel(IsContentShowing)
            Else
                MainForm.ExpandFilterPanel(IsContentShowing)
            End If

            Fields.Tabs.ResumeDrawing()

        Catch ex As Structures.ScreenDataException
            SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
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


#End Region


#Region "Events"

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub


    ''' <summary>
    ''' Guarded because this can be called before Initialise has created Fields.
    ''' </summary>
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
    ''' Falls back to the first filter when no initial control has been set.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()

        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstFilter()
        End If
    End Sub

#End Region


#Region "Generic Methods"

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Moves by tab stops only, includes nested controls and wraps around at the ends.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
        ' The search starts from the collapse button, so focus lands on the next tab-stop control
        ' after it in the expanded filter panel.
        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing) _
        .SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub


    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

        With Fields
            Dim contentPanel As LayoutPanel =
                App.MainForm.ScreenDock.GetLayoutPanel(
                RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            ' Returns without change if the dock has no content panel, and the collapse button
            ' keeps its current permission.
            If contentPanel Is Nothing Then Exit Sub

            contentPanel.Visible = isVisible
            If isVisible Then
                ' The collapse button is editable only while content is visible and hidden
                ' otherwise.
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
            Else
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If
        End With

    End Sub

#End Region
End Class
End Namespace
