' Hosts the team role list screen. It creates the Fields, DataBinder, BusinessLogic, Controller
' and View objects, each of which receives this configuration, and forwards framework calls such
' as show, refresh, key presses and tab navigation to them. Initialise builds the objects in
' order: Fields before the classes that read it, and BusinessLogic before Controller, whose
' constructor attaches handlers through both. Exceptions during initialise or refresh go to
' SetAbortAndClose and end in a critical error on the main form. IsInitialised is False until the
' first ShowScreen finishes, which forces the first grid load.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Main.Screens.Controls
Imports ZALRONOR.Main.Screens.Controls.Tabs
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace TeamRole.List
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

#Region " Class Declarations "
  ''' <summary>
  ''' These objects are created once in Initialise, only when still Nothing, and are reused on later
  ''' initialisations.
  ''' </summary>
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
#End Region

#Region " Delegates "
  Public Sub New()
    IsInitialised = False
  End Sub
#End Region

#Region "Properties"


#Region "Events"
#End Region

#End Region

#Region " Implementation Properties "
  Public Property IsInitialised As Boolean
  Public Property SpawnParameters As SpawnParameters
  ''' <summary>
  ''' Untyped lookup of the content panel, used by SelectNextControl to move focus inside the
  ''' screen.
  ''' </summary>
  Friend ReadOnly Property Screen
    Get

      Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
  ''' Shadows the base Fields with this screen's typed Fields, returning the _fields object built in
  ''' Initialise.
  ''' </summary>
  Friend Shadows ReadOnly Property Fields As Fields
    Get
      Return _fields
    End Get
  End Property

#End Region

#Region " Implementation Methods "
  ''' <summary>
  ''' Resets the abort state and the initialised flag, builds any missing objects, selects the
  ''' default tab and then initialises the view.
  ''' </summary>
  Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = spawnParameters
    IsInitialised = False
    Me.ClearAbortAndClose()
    Me.ScreenTitle = "Team Roles"
    Try
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      ' Controller must come after Fields and BusinessLogic, because its constructor attaches
      ' their handlers.
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)
      Fields.Tabs.SelectDefaultTab(True)
      _view.Initialise()
    Catch ex As ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      ' Whichever catch flagged the abort, the critical error is raised once here.
      If IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      'Control containers should be enabled - individual controls maybe disabled further down the structure as a final step
      .GridTab.ControlPermissions.ApplyPermissionType()

      'Permissions are restricted to edit or disabled only, so you can only have Enabled or Disabled
      .GridSaveButton.ControlPermissions.ApplyPermissionType()

    End With
  End Sub

  ''' <summary>
  ''' Clears the cached grid data and the grid while WFSV.IsSuppressEvents is set. Refresh then runs
  ''' while IsInitialised is still False, so RefreshGrids_GridTab always reloads the grid on first
  ''' show.
  ''' </summary>
  Public Overrides Sub ShowScreen()
    Fields.Tabs.SuspendDrawing()
    WFSV.IsSuppressEvents = True
    Grid_DATA.CacheItem = Nothing
    Fields.Grid.Clear()
    WFSV.IsSuppressEvents = False
    Refresh()
    IsInitialised = True
  End Sub

  ''' <summary>
  ''' Only the Grid tab has work. It reloads the grid if needed, recomputes permissions, focuses the
  ''' initial control and optionally refreshes main menu counts.
  ''' </summary>
  Public Overrides Sub Refresh()
    Try
      Fields.Tabs.SuspendDrawing()
      Me.IsContentShowing = True
      Dim selectedTab = Fields.Tabs.SelectedTab
      Select Case selectedTab
        Case "Grid"
          If IsContentShowing Then
            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
          End If
          _businessLogic.Grid_RefreshControlPermissions(UserInteractionType.Initialisation)
      End Select
      SelectInitialControl()
      If RENNONOR.IsRefreshMenuCount Then
        MainForm.RefreshMenuItems()
      End If
      Fields.Tabs.ResumeDrawing()
    Catch ex As ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      ' On abort, both dirty flags are cleared and permissions recomputed, so the main form leaves
      ' the modal state before the critical error is raised.
      If IsAbortAndClose Then
        DataBinder.IsDirty = False
        Fields.Grid.IsDirty = False
        BusinessLogic.Grid_RefreshControlPermissions(UserInteractionType.Initialisation)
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

  ''' <summary>
  ''' Guards against being called before Initialise has created Fields and its tabs.
  ''' </summary>
  Public Overrides Sub SelectNext()
    If Me.Fields Is Nothing Then
      Exit Sub
    End If
    If Me.Fields.Tabs Is Nothing Then
      Exit Sub
    End If
    Me.Fields.Tabs.SelectNext()
  End Sub

  Public Overrides Sub SelectPrevious()
    If Me.Fields Is Nothing Then
      Exit Sub
    End If
    If Me.Fields.Tabs Is Nothing Then
      Exit Sub
    End If
    Me.Fields.Tabs.SelectPrevious()
  End Sub

  ''' <summary>
  ''' Does nothing when no initial control is set.
  ''' </summary>
  Public Overrides Sub SelectInitialControl()
    If InitialControl Is Nothing Then
    Else
      InitialControl.Focus()
      InitialControl.Select()
    End If
  End Sub

#End Region

#Region " Implementation Methods - Chrome "
#End Region

#Region " Local Methods "
  ''' <summary>
  ''' Relies on the Windows Forms SelectNextControl of the content panel, visiting tab stops only,
  ''' including nested controls, and wrapping at the end.
  ''' </summary>
  Friend Sub SelectNextControl(ByVal currentControl As Windows.Forms.Control, ByVal isForward As Boolean)

    'Get the next tab index higher than the current control
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

  End Sub

#End Region




End Class
End Namespace
