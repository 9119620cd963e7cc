' Configures the Event Log editor dialog and drives its lifecycle. Initialise builds the Fields,
' DataBinder, BusinessLogic, Controller and View around this instance. ShowScreen clears the
' shared cache and runs the first Refresh, and each Refresh reloads data through DataBinder and
' recolours the status box. IsInitialised separates the first refresh, which resets the fields
' from the spawn parameters, from later ones. Any exception in Initialise or Refresh becomes the
' base abort state and is reported to MainForm.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports Controls = RalnoRo.WinForms.Controls
Imports ZALRONOR.Common

Namespace EventLog.Editor
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

#Region "  Interface Configuraiton Implementation "

  ''' <summary>
  ''' Stays False until ShowScreen has finished its first Refresh. DataBinder reads it to decide
  ''' whether to take EventLogID from SpawnParameters.
  ''' </summary>
  Public Property IsInitialised As Boolean = False
  Public Property SpawnParameters As SpawnParameters
  Friend Property IsCloseOnSave As Boolean = True
  Friend Property IsResetOnSave As Boolean = False

  'Implementation
  Friend ReadOnly Property Screen As Object
    Get
      Return MyBase.DialogForm
    End Get
  End Property

  Friend ReadOnly Property BusinessLogic As ZALRONOR.Main.Screens.EventLog.Editor.BusinessLogic
    Get
      Return _businessLogic
    End Get
  End Property
  Friend ReadOnly Property DataBinder As DataBinder
    Get
      Return _dataBinder
    End Get
  End Property

  Friend ReadOnly Property Fields As ZALRONOR.Main.Screens.EventLog.Editor.Fields
    Get
      Return DirectCast(_fields, Fields)
    End Get
  End Property

#End Region

#Region "  Methods "
#Region "    Initialise() "

  ''' <summary>
  ''' Each collaborator is created only when it is missing, so a repeated Initialise reuses the
  ''' existing Fields and their controls. Only the spawn parameters, the abort state and
  ''' IsInitialised are reset.
  ''' </summary>
  Public Overrides Sub Initialise(spawnParams As ISpawnParameters)
    Me.SpawnParameters = DirectCast(spawnParams, SpawnParameters)
    IsInitialised = False
    MyBase.ClearAbortAndClose()

    MyBase.DialogWidth = 620
    MyBase.DialogHeight = 705
    MyBase.ScreenTitle = "Event Log"

    Try
      If _fields Is Nothing Then
        _fields = New ZALRONOR.Main.Screens.EventLog.Editor.Fields(Me)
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

    Catch dex As Common.Structures.ScreenDataException
      MyBase.SetAbortAndClose(dex.ErrorType, dex.Message, dex.ParameterText, dex.UserErrorMessage)
    Catch ex As Exception
      MyBase.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      ' Runs after either catch, so any abort recorded above is reported to MainForm.
      If MyBase.IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try

  End Sub

#End Region
#Region "    ApplyInitialPermissions() "

  Public Overrides Sub ApplyInitialPermissions()

    With Fields
      ' basic permission type on all visible controls 
      .CompositeEventStatusNameTextBox.ControlPermissions.ApplyPermissionType()
      .CompositeEventStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .JobDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
      .JobDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .NotesTextBox.ControlPermissions.ApplyPermissionType()
      .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
    
    End With

  End Sub

#End Region
#Region "    ShowScreen() "

  Public Overrides Sub ShowScreen()

    ' Clearing the shared cache makes SCREENDATA.IsValid return False, so the Refresh below always
    ' reloads the record. Events are suppressed while the cache is cleared.
    WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    WFSV.IsSuppressEvents = False

    Me.Refresh()

    ' Pressing Esc on the dialog then clicks the Close button.
    MyBase.DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl

    Me.DataBinder.SetControlInitialValues()
    ' Set after the first Refresh, so later refreshes keep the current EventLogID instead of
    ' resetting it from the spawn parameters.
    Me.IsInitialised = True

  End Sub
#End Region
#Region "    Refresh() "
  '
  'Refresh() acts to refresh information displayed in the controls on the current screen not the screen dimensions or label
  'It's purpose is to respond to changes in data and check if reloads and rekeys have occurred elsewhere in the application
  '
  Public Overrides Sub Refresh()
    Try
      ' Reloads when the screen is not yet initialised, has unsaved edits, or its cached record is
      ' missing or stale. For example, an initialised, clean screen with a live cache skips the
      ' reload. IsValid is evaluated only when the first part is False, and it may clear the cache
      ' itself.
      If Not (Me.IsInitialised = True AndAlso _dataBinder.IsDirty = False) OrElse Not SCREENDATA.IsValid Then
        _dataBinder.RefreshControls()
      End If

      MyBase.IsContentShowing = True

      Me.SelectInitialControl()
      ' Runs after any reload so the status colours match the current cache.
      _businessLogic.ApplyTrafficLight()

      If Helpers.RENNONOR.IsRefreshMenuCount Then
        MainForm.RefreshMenuItems()
      End If

    Catch dex As Common.Structures.ScreenDataException
      MyBase.SetAbortAndClose(dex.ErrorType, dex.Message, dex.ParameterText, dex.UserErrorMessage)
    Catch ex As Exception
      MyBase.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If MyBase.IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try

  End Sub
#End Region

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function

  Public Overrides Sub KeyDown(key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectInitialControl()
    If MyBase.InitialControl IsNot Nothing Then
      MyBase.InitialControl.Focus()
      MyBase.InitialControl.Select()
    Else
    End If
  End Sub

  Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
    ' Moves focus among tab-stop controls, including nested ones. It wraps from the last control
    ' to the first, or from the first to the last when moving backward.
    Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

#End Region
End Class
End Namespace
