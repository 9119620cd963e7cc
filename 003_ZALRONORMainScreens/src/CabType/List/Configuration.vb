' Hosts the cab type list screen. It builds the screen's field set, data binder, business logic,
' controller and view, and then passes lifecycle calls on to them. Initialise must run first.
' ShowScreen clears the cached grid data and the grid, then calls Refresh, which asks the business
' logic to reload the grid and recompute its permissions when the Grid tab is selected. Failures
' in Initialise or Refresh are recorded with SetAbortAndClose and reported to the main form as a
' critical screen error.
Imports ZALRONOR.Main.Screens.CabType.List
Imports ZALRONOR.Common
Imports RalnoRo.WinForms

Namespace CabType.List

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Shadows the base view member so this screen keeps its own strongly typed View.
    ''' </summary>
    Private Shadows _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Property IsInitialised As Boolean = False

    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Each helper is created only while it is still Nothing, so a repeated Initialise reuses it
    ''' and the controller does not attach its handlers twice. The order matters: the Controller
    ''' constructor reads Fields and BusinessLogic, so both must exist before it is created.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParams As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParams
        Me.IsInitialised = False
        ClearAbortAndClose()
        ScreenTitle = "Cab Types"
        Try
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
            Fields.Tabs.SelectDefaultTab()
            _view.Initialise()
        Catch ex1 As Structures.ScreenDataException
            SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex2.Message, ex2.StackTrace)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .GridTab.ControlPermissions.ApplyPermissionType()
            .GridSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' Cached data and grid rows are cleared while events are suppressed, and IsInitialised
        ' becomes True only after Refresh has run.
        Fields.Tabs.SuspendDrawing()
        Settings.WFSV.IsSuppressEvents = True
        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()
        Settings.WFSV.IsSuppressEvents = False
        Me.Refresh()
        Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()

        Try
            Fields.Tabs.SuspendDrawing()
            IsContentShowing = True
            ' Only the Grid tab has work to do here; any other selected tab gets no data reload
            ' and no permission refresh.
            Select Case Fields.Tabs.SelectedTab
                Case "Grid"
                    If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    _businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ScreenRefresh)
            End Select
            SelectInitialControl()
            If ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Fields.Tabs.ResumeDrawing()
        Catch ex1 As Structures.ScreenDataException
            SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex2.Message, ex2.StackTrace)
        Finally
            If IsAbortAndClose Then
                ' On an aborted refresh both dirty flags are cleared and permissions are
                ' recomputed before the critical error is raised, so Grid_Save sends nothing while
                ' the flags stay False.
                DataBinder.IsDirty = False
                Fields.Grid.IsDirty = False
                BusinessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ScreenRefresh)
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        If Fields IsNot Nothing Then
            If Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
        End If
    End Sub

    Public Overrides Sub SelectPrevious()
        If Fields IsNot Nothing Then
            If Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
        End If
    End Sub

    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        End If
    End Sub

    ''' <summary>
    ''' Moves between tab-stop controls, including nested ones, inside the content panel and wraps
    ''' around at either end.
    ''' </summary>
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Typed as Object, so the SelectNextControl call made on it is resolved late, at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
    ''' Casts the base class's field holder, which Initialise creates, to this screen's Fields type.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property

End Class

End Namespace
