' Sets up and runs the VAT type list screen. Initialise creates the Fields, DataBinder,
' BusinessLogic, Controller and View objects once and reuses them on later calls, then selects the
' default tab and initialises the view. ShowScreen clears the cached grid data and the grid, then
' calls Refresh. For the "Grid" tab, Refresh has BusinessLogic reload the grid and re-evaluate its
' control permissions. Both Initialise and Refresh turn any exception into an abort-and-close
' state and then report it to MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Events
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings

Imports ZALRONOR.Main.Screens.VATType.List

Namespace VATType.List
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration
    ''' <summary>
    ''' False while Initialise runs. Set to True only at the end of ShowScreen, after the first
    ''' Refresh.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Looks up the content panel by id on every read. Its type is Object, so the SelectNextControl
    ''' call made on it below is late-bound.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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

    ''' <summary>
    ''' The spawn parameters are stored before anything else, and both flags are reset, so a
    ''' repeated Initialise starts from a clean state. Because of ClearAbortAndClose, an abort from
    ''' an earlier run cannot trigger the critical-error report in the Finally block.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        IsInitialised = False
        ClearAbortAndClose()
        ScreenTitle = "VAT Types"
        Try
            Try
                ' Each object is created only if it does not exist yet, so calling Initialise
                ' again keeps the existing instances and the event handlers already attached to
                ' them.
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If
                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If
                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If
                ' The Controller constructor reads Fields and BusinessLogic to attach its event
                ' handlers, so both must already exist when it is created here.
                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If
                If _view Is Nothing Then
                    _view = New View(Me)
                End If
                Fields.Tabs.SelectDefaultTab()
                _view.Initialise()
            Catch ex As ZALRONOR.Common.Structures.ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            End Try
        Finally
            ' This check runs in Finally, so an abort set by either catch is reported to MainForm
            ' before the method returns.
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Only the grid tab and the grid save button have their permissions applied at this point.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .GridTab.ControlPermissions.ApplyPermissionType()
            .GridSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        Fields.Tabs.SuspendDrawing()
        ' Events are suppressed only while the cache and grid are cleared, so handlers such as
        ' Grid_GridChanged do not react to the clearing.
        WFSV.IsSuppressEvents = True
        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()
        WFSV.IsSuppressEvents = False
        Refresh()
        ' Refresh handles its own exceptions, so this line is reached even when the refresh
        ' aborted the screen.
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            Try
                Fields.Tabs.SuspendDrawing()
                IsContentShowing = True
                ' Only the "Grid" tab triggers a data reload. Any other tab name skips straight to
                ' selecting the initial control.
                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        If IsContentShowing Then
                            ' The handler-shaped method is called directly, with Nothing passed as
                            ' both sender and event arguments.
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If
                        _businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
                End Select
                SelectInitialControl()
                ' The main menu items are refreshed only when RENNONOR.IsRefreshMenuCount is set.
                If ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If
                Fields.Tabs.ResumeDrawing()
            Catch ex As ZALRONOR.Common.Structures.ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            End Try
        Finally
            ' On abort, both dirty flags are cleared before permissions are re-evaluated and the
            ' critical error is raised. This means the permission refresh sees no pending edits.
            If IsAbortAndClose Then
                DataBinder.IsDirty = False
                Fields.Grid.IsDirty = False
                BusinessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' _view is created in Initialise, so Initialise must run before this method is called.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    ''' <summary>
    ''' Key handling is fully delegated to BusinessLogic, which exists only after Initialise has
    ''' run.
    ''' </summary>
    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' The null guards make tab navigation do nothing if it is called before Fields or its Tabs
    ''' exist.
    ''' </summary>
    Public Overrides Sub SelectNext()
        If Fields IsNot Nothing Then
            If Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectNext()
            End If
        End If
    End Sub

    Public Overrides Sub SelectPrevious()
        If Fields IsNot Nothing Then
            If Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectPrevious()
            End If
        End If
    End Sub

    ''' <summary>
    ''' When no initial control is set, focus is left unchanged.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
        End If
    End Sub

    ''' <summary>
    ''' Only tab-stop controls are visited, including those in nested containers. With wrap enabled,
    ''' moving past the last control returns to the first.
    ''' </summary>
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
End Class
End Namespace
