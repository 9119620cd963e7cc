' Serves as the shared context for the build type list screen and implements the base
' Configuration lifecycle for it. It owns the Fields, DataBinder, BusinessLogic, Controller and
' View objects, each constructed with this instance. Initialise builds those parts and the view.
' ShowScreen clears the grid and performs the first Refresh, and Refresh reloads the Grid tab and
' reapplies control permissions. Failures in Initialise or Refresh become an abort-and-close state
' that is reported to MainForm.ScreenCriticalError.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Settings

Namespace BuildType.List

Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

#Region " Variables "
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
#End Region

#Region " Constructor "
  Public Sub New()
    ' IsInitialised stays False until ShowScreen finishes its first Refresh; RefreshGrids_GridTab
    ' reads it to force the initial grid load.
    IsInitialised = False
  End Sub
#End Region

#Region " Properties "
  Public Property IsInitialised() As Boolean

  Public Property SpawnParameters() As SpawnParameters
#End Region



#Region " Screen Objects "
#Region " Screen "
  Friend ReadOnly Property Screen() As Object
    Get
      ' Looks up the content panel inside the screen window; SelectNextControl moves focus within
      ' it.
      Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
    End Get
  End Property
#End Region

#Region " Business Logic "
  Friend ReadOnly Property BusinessLogic() As BusinessLogic
    Get
      Return _businessLogic
    End Get
  End Property
#End Region

#Region " DataBinder "
  Friend ReadOnly Property DataBinder() As DataBinder
    Get
      Return _dataBinder
    End Get
  End Property
#End Region

#Region " Fields "
  Friend Overloads ReadOnly Property Fields() As Fields
    Get
      ' Narrows the base class's _fields to this screen's Fields type; it is Nothing until
      ' Initialise runs.
      Return CType(_fields, Fields)
    End Get
  End Property
#End Region

#End Region

#Region " System Methods "
#Region " Initialise "
  ''' <summary>
  ''' Creation order matters: Controller's constructor attaches handlers to Fields controls and
  ''' BusinessLogic methods, so both must exist before it. Each part is created only when missing,
  ''' so a second Initialise reuses them instead of wiring the handlers again.
  ''' </summary>
  Public Overrides Sub Initialise(ByVal parameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = CType(parameters, SpawnParameters)
    IsInitialised = False

    ClearAbortAndClose()

#Region " Set title "
    ScreenTitle = "Build Types"
#End Region

    Try

#Region " Instantiate MVC Classes "
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)
#End Region

      Fields.Tabs.SelectDefaultTab(True)

      _view.Initialise()

    Catch ex As ZALRONOR.Common.Structures.ScreenDataException
      ' A ScreenDataException carries its own error type and user message; any other exception is
      ' recorded as an unhandled screen error with its stack trace.
      SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

    Finally

      ' Reporting sits in Finally so that an abort set by either Catch reaches the main form.
      If IsAbortAndClose Then _
         MainForm.ScreenCriticalError(Me, Nothing)

    End Try

  End Sub
#End Region

#Region " Apply Initial Permissions "
  Public Overrides Sub ApplyInitialPermissions()

    With Me.Fields

      'Apply tab permissions
      .GridTab.ControlPermissions.ApplyPermissionType()
      .GridSaveButton.ControlPermissions.ApplyPermissionType()

    End With

  End Sub
#End Region

#Region " ShowScreen "
  Public Overrides Sub ShowScreen()

#Region " Clear controls (before column branches to ensure data does not flow into "
    Me.Fields.Tabs.SuspendDrawing()

    'Suppress events during clear
    WFSV.IsSuppressEvents = True

    ' Event suppression through WFSV.IsSuppressEvents covers only the clearing of the cache item
    ' and the grid, and is switched off again before Refresh runs.
    Grid_DATA.CacheItem = Nothing
    Me.Fields.Grid.Clear()

    WFSV.IsSuppressEvents = False
#End Region

    Refresh()

    ' Set only after the first Refresh, so that call always loads the grid.
    IsInitialised = True

  End Sub
#End Region

#Region " Refresh "
  Public Overrides Sub Refresh()

    Try

      Fields.Tabs.SuspendDrawing()

      IsContentShowing = True

      ' Only the Grid tab has content here; any other selected tab goes straight to focus and menu
      ' handling.
      Select Case Fields.Tabs.SelectedTab

        Case "Grid"
          If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
          _businessLogic.Grid_RefreshControlPermissions(UserInteractionType.Refresh)

      End Select

      SelectInitialControl()

      If Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Fields.Tabs.ResumeDrawing()

    Catch ex As ZALRONOR.Common.Structures.ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

    Finally
      ' On abort the dirty flags are cleared and permissions recomputed, so a screen in modal
      ' state leaves it and the menus are re-enabled before the error is reported.
      If IsAbortAndClose Then
        DataBinder.IsDirty = False
        Fields.Grid.IsDirty = False
        BusinessLogic.Grid_RefreshControlPermissions(UserInteractionType.Refresh)
        MainForm.ScreenCriticalError(Me, Nothing)
      End If

    End Try

  End Sub
#End Region

#Region " GetScreenView "
  Public Overrides Function GetScreenView() As LayoutPanel

    Return _view.CreateScreen()

  End Function
#End Region

#Region " Keyboad "
  Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)

    _businessLogic.KeyDown(key)

  End Sub
#End Region

#Region " Focus "
#Region " SelectNext "
  Public Overrides Sub SelectNext()
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
  End Sub
#End Region

#Region " SelectPrevious "
  Public Overrides Sub SelectPrevious()
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
  End Sub
#End Region

#Region " SelectInitialControl "
  Public Overrides Sub SelectInitialControl()

    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    End If

  End Sub
#End Region

#Region " SelectNextControl "
  Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)

    ' The arguments select the forward or backward direction, tab stops only, nested controls
    ' included, and wrapping at the end.
    Screen.SelectNextControl(currentControl, isForward, True, True, True)

  End Sub
#End Region
#End Region

#End Region

End Class
End Namespace
