' Loads and refreshes a screen that lists end users in an editable grid. Initialise creates the
' screen's Fields, DataBinder, BusinessLogic, Controller and View. Each is created only when it is
' still missing, so later calls reuse them. ShowScreen clears the cached grid data and the grid,
' then calls Refresh. For the "Grid" tab, Refresh asks BusinessLogic to reload the grids and
' recalculate control permissions. Failures in Initialise or Refresh go through SetAbortAndClose,
' and then MainForm.ScreenCriticalError reports them.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Constants
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Textboxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Structures

Namespace EndClient.List
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Created lazily in Initialise and kept for the life of this configuration, so re-initialising
    ''' reuses the same instances.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Reset to False at the start of Initialise and set to True only at the end of ShowScreen,
    ''' after the first Refresh has run.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters

    Friend ReadOnly Property Screen As Object
        Get
            ' Looks up the content panel by its id each time it is read; the result is typed as
            ' Object, so members used on it are resolved at run time.
            Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
            ' _fields comes from the base class and is set to this screen's Fields in Initialise;
            ' before that this property returns Nothing.
            Return DirectCast(_fields, Fields)
        End Get
    End Property

#Region "Initialisation - top down"

    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        ' This cast is outside the Try, so spawn parameters of another type raise an
        ' InvalidCastException to the caller instead of aborting the screen.
        Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

        IsInitialised = False
        ' Clears any abort state left by an earlier run, so the Finally block below reacts only to
        ' failures from this call.
        ClearAbortAndClose()
        ScreenTitle = "End Users"

        Try
            ' Order matters: Controller's constructor attaches handlers to Fields controls and
            ' BusinessLogic methods, so both must exist before it is built. The Is Nothing guards
            ' also stop a second Initialise from attaching the handlers twice.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()

        Catch ex As ScreenDataException
            ' ScreenDataException carries its own error type, parameters and user message; any
            ' other exception is recorded as an unhandled screen error with its stack trace.
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

        Finally
            ' Runs in Finally so the critical error is reported whichever catch set the abort
            ' flag.
            If IsAbortAndClose = True Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .GridTab.ControlPermissions.ApplyPermissionType()
            .GridSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

#End Region

#Region "Refresh"

    Public Overrides Sub ShowScreen()
        Fields.Tabs.SuspendDrawing()

        ' Events are suppressed only while the cache and grid are cleared, so clearing them does
        ' not trigger the grid's change handling.
        WFSV.IsSuppressEvents = True
        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()
        WFSV.IsSuppressEvents = False

        ' Refresh reloads the grid; IsInitialised is set only after it returns.
        Refresh()

        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            Fields.Tabs.SuspendDrawing()

            IsContentShowing = True

            ' Only the "Grid" tab loads data here; for any other selected tab, Refresh only sets
            ' focus and updates the menu.
            Select Case Fields.Tabs.SelectedTab
                Case "Grid"
                    If IsContentShowing = True Then
                        _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    End If
                    _businessLogic.Grid_RefreshControlPermissions(UserInteractionType.NonSpecific, Nothing)
            End Select

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount = True Then
                MainForm.RefreshMenuItems()
            End If

            Fields.Tabs.ResumeDrawing()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

        Finally
            ' On abort, both dirty flags are cleared and permissions are recalculated before the
            ' critical error is reported, so the screen no longer shows pending edits.
            If IsAbortAndClose = True Then
                DataBinder.IsDirty = False
                Fields.Grid.IsDirty = False
                BusinessLogic.Grid_RefreshControlPermissions(UserInteractionType.NonSpecific, Nothing)
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
    End Sub

    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        End If
    End Sub

    Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
        ' Moves focus among tab-stop controls inside the content panel, including nested ones, and
        ' wraps from the last control to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

#End Region

End Class
End Namespace
