' Builds and drives the Item Types list screen. Initialise creates the Fields, DataBinder,
' BusinessLogic, Controller and View, each only if missing, and lets the View set itself up.
' ShowScreen clears the grid and performs the first Refresh, and Refresh reloads the selected tab
' and recomputes permissions. Initialise and Refresh turn any exception into an abort-and-close
' state and report it to the main form as a screen critical error. Other members hand key presses,
' tab navigation and focus moves to the collaborators.
Imports Base = RalnoRo.WinForms.Base
Imports Constants = RalnoRo.WinForms.Constants
Imports Helpers = ZALRONOR.Common.Helpers
Imports Interfaces = RalnoRo.WinForms.Interfaces
Imports Panels = RalnoRo.WinForms.Layout.Panels
Imports Settings = RalnoRo.WinForms.Settings
Imports Structures = ZALRONOR.Common.Structures

Namespace ItemType.List
Public Class Configuration
    Inherits Base.Configuration

    ''' <summary>
    ''' The screen counts as uninitialised until ShowScreen completes its first Refresh.
    ''' </summary>
    Sub New()
        IsInitialised = False
    End Sub

    'Main View screen:
    Private _view As View

    ''' <summary>
    ''' Returns the content panel typed as Object, so SelectNextControl calls it late-bound.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
        End Get
    End Property

    Private _IsInitialised As Boolean

    Public Property IsInitialised() As Boolean
        Get
            Return _IsInitialised
        End Get
        Set(ByVal value As Boolean)
            _IsInitialised = value
        End Set
    End Property

    ''' <summary>
    ''' Each call resets the abort state and the initialised flag, while collaborators that already
    ''' exist are reused.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        IsInitialised = False
        ClearAbortAndClose()

        ScreenTitle = "Item Types"
        Try
            ' Order matters: the Controller constructor reads Fields and BusinessLogic to attach
            ' handlers, so both must exist before it is built.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            Me.Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()

        Catch ex2 As Structures.ScreenDataException
            SetAbortAndClose(ex2.ErrorType, ex2.Message, ex2.ParameterText, ex2.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            ' Runs after either catch and reports the failure to the main form.
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me, Nothing)
            End If
        End Try
    End Sub

    Private _SpawnParameters As SpawnParameters

    Public Property SpawnParameters() As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(ByVal value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property

    Public Overrides Sub ShowScreen()
        Me.Fields.Tabs.SuspendDrawing()

        ' The global IsSuppressEvents flag is set only around clearing the cache and the grid, and
        ' it is reset before Refresh runs.
        Settings.WFSV.IsSuppressEvents = True
        Grid_DATA.CacheItem = Nothing

        Me.Fields.Grid.Clear()
        Settings.WFSV.IsSuppressEvents = False

        Me.Refresh()

        ' Set after Refresh, so the first Refresh sees IsInitialised as False and
        ' RefreshGrids_GridTab loads data instead of exiting early.
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            Me.Fields.Tabs.SuspendDrawing()
            IsContentShowing = True
            Dim selectedTab As String = Me.Fields.Tabs.SelectedTab
            ' Only the Grid tab is refreshed. For any other tab, only the initial control, menu
            ' refresh and redraw steps run.
            Select Case selectedTab
                Case "Grid"
                    If Me.IsContentShowing Then
                        Me._businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    End If
                    Me._businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.View)
            End Select
            Me.SelectInitialControl()
            If Helpers.RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If
            Me.Fields.Tabs.ResumeDrawing()
        Catch ex2 As Structures.ScreenDataException
            SetAbortAndClose(ex2.ErrorType, ex2.Message, ex2.ParameterText, ex2.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            ' On failure the dirty flags are cleared before permissions are recomputed, so any
            ' modal state is lifted and the menus return to Edit before the critical error is
            ' shown.
            If IsAbortAndClose Then
                Me.DataBinder.IsDirty = False
                Me.Fields.Grid.IsDirty = False
                Me.BusinessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.View)
                MainForm.ScreenCriticalError(Me, Nothing)
            End If
        End Try
    End Sub

    Friend ReadOnly Property Fields() As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property DataBinder() As DataBinder
        Get
            Return _dataBinder
        End Get
    End Property

    Dim _dataBinder As DataBinder

    Friend ReadOnly Property BusinessLogic() As BusinessLogic
        Get
            Return _businessLogic
        End Get
    End Property

    Dim _businessLogic As BusinessLogic


    Private _controller As Controller

    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            .GridTab.ControlPermissions.ApplyPermissionType()
            .GridSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Function GetScreenView() As Panels.LayoutPanel
        Return Me._view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        Me._businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Tab navigation is skipped while Fields or its Tabs are not built yet.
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
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        End If
    End Sub

    ''' <summary>
    ''' Moves focus within the content panel, counting only tab stops, stepping into nested
    ''' containers and wrapping around at the ends.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

End Class
End Namespace
