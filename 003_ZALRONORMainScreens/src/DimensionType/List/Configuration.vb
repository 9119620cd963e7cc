' Assembles and drives the Dimension Types list screen. Initialise creates the Fields, DataBinder,
' BusinessLogic, Controller and View once each, selects the default tab and builds the view;
' ShowScreen clears the grid and then calls Refresh. Refresh reloads the Grid tab through
' BusinessLogic and recomputes the modal permissions. In Initialise or Refresh, a
' ScreenDataException or any other exception sets the abort state, and
' MainForm.ScreenCriticalError is then called. IsInitialised stays False until ShowScreen
' finishes, and BusinessLogic reads it to decide whether the grid data must be reloaded.
Imports RalnoRo.WinForms.Constants

Imports Entities = ZALRONOR.Common
Imports Structs = ZALRONOR.Common.Structures


Imports NavSettings = RalnoRo.WinForms.Base.NavigationSettings
Imports UserInfo = RalnoRo.WinForms.Base.UserInformationSettings
Imports RalnoRo.WinForms.Controls.Binding
Imports RalnoRo.WinForms.Security

Namespace DimensionType.List

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Sub New()
        IsInitialised = False

    End Sub

    Public Property IsInitialised As Boolean

    Public Property SpawnParameters As SpawnParameters


    ''' <summary>
    ''' The content panel that SelectNextControl searches for the next control to focus.
    ''' </summary>
    Friend ReadOnly Property Screen

        Get
            Return ScreenWindow.ScreenPanel.
                        FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
            ' _fields is held by the base configuration, so it is cast to this screen's Fields
            ' type here.
            Return CType(_fields, Fields)

        End Get

    End Property


    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = spawnParameters

        ' Reset so that a screen that is being reopened is treated as new and its abort state from
        ' an earlier failure does not carry over.
        IsInitialised = False
        ClearAbortAndClose()

        ScreenTitle = "Dimension Types"
        Try

            ' instantiate
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            ' The Controller constructor attaches handlers through config.Fields and
            ' config.BusinessLogic, so it must be created after both.
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            ' this must happen before the ApplyInitialPermissions call
            ' select Grid as the initial tab
            Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()
        Catch ex As Structs.ScreenDataException

            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception

            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            ' Runs on both paths, so the main form is told about any failure recorded by either
            ' Catch block.
            If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

        Dim screenFields As Fields = Me.Fields

        screenFields.GridTab.ControlPermissions.ApplyPermissionType()
        screenFields.GridSaveButton.ControlPermissions.ApplyPermissionType()

    End Sub

    ''' <summary>
    ''' Includes the initial database connection.
    ''' </summary>
    Public Overrides Sub ShowScreen()

        Fields.Tabs.SuspendDrawing()
        ' The grid is cleared only between these two flag settings.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True ' suppress control events
        'Grids should not be cleared until the screen is first showing
        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

        ' IsInitialised is still False here, so RefreshGrids_GridTab cannot take its early exit
        ' and always rebinds the grid on first show.
        Refresh()

        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()

        Try
            Fields.Tabs.SuspendDrawing()
            ' Set just before the check on the Grid tab, so that check passes on every Refresh.
            IsContentShowing = True

            ' this is important. Do not refresh tabs!
            Dim tab As String = Fields.Tabs.SelectedTab

            ' Only the "Grid" tab is handled; any other selected tab name skips the reload and the
            ' permission update.
            Select Case tab

                Case "Grid"
                    ' ensure our table is loaded (it should already be)
                    If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    ' Recomputed after the reload, because the reload can change the dirty flags
                    ' that decide modality.
                    _businessLogic.Grid_RefreshControlPermissions(UserInteractionType.Screen)
            End Select

            SelectInitialControl()

            If Entities.Helpers.RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()
            Fields.Tabs.ResumeDrawing()

        Catch ex As Structs.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally

            ' Clearing both dirty flags makes Grid_RefreshControlPermissions see a non-modal
            ' screen, so a screen that was modal releases the main form and the other windows
            ' before the critical error is raised.
            If IsAbortAndClose Then
                ' there was no need to call 'DoNotMakeDirty(value)' because it is being  
                ' set here directly.. as ClearAbortAndClose is never called.
                DataBinder.IsDirty = False
                Fields.Grid.IsDirty = False
                BusinessLogic.Grid_RefreshControlPermissions(UserInteractionType.Screen)
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    ''' <summary>
    ''' All shortcut keys (F11, F12, Alt+S, Alt+C) are handled by BusinessLogic.
    ''' </summary>
    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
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

    Public Overrides Sub SelectInitialControl()


        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        End If

    End Sub

    Friend Sub SelectNextControl(currentControl As Control,
                                isForward As Boolean)

        ' Moves only between tab-stop controls, includes nested children and wraps past the last
        ' control.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

End Class

End Namespace
