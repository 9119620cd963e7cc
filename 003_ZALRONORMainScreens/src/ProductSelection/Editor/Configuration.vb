' Holds the copy-product dialog's settings and creates its Fields, DataBinder, BusinessLogic,
' Controller and View once, giving each a reference back to itself. ShowScreen clears cached
' screen data and calls Refresh to load controls, permissions and focus. It then ties the dialog's
' accept and cancel buttons to the save and cancel buttons and marks the screen initialised.
' Refresh reloads data only when needed and sends failures through abort-and-close.
Imports RalnoRo
Imports ZALRONOR.Common.Helpers

Namespace ProductSelection.Editor

Public Class Configuration
  Inherits WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

#Region " Properties "

  Public Property IsInitialised() As Boolean = False
  Public Property SpawnParameters() As SpawnParameters
  ''' <summary>
  ''' With the default of True, a successful save closes the dialog with OK instead of reloading it.
  ''' </summary>
  Friend Property IsCloseOnSave() As Boolean = True
  Friend Property IsResetOnSave() As Boolean = False

#End Region

#Region "Properties for EFVariable Access"

  ''' <summary>
  ''' Typed as Object, so SelectNextControl calls made through it are late-bound.
  ''' </summary>
  Friend ReadOnly Property Screen() As Object
    Get
      Return DialogForm
    End Get
  End Property

#End Region

#Region "Configuration Implementations"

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

  ''' <summary>
  ''' Shadows hides any inherited Fields member, so callers here get the screen's own Fields type.
  ''' </summary>
  Friend Shadows ReadOnly Property Fields() As Fields
    Get
      Return _fields
    End Get
  End Property

#End Region

#Region "Properties for base class Implementations"

  ''' <summary>
  ''' Creation order matters: DataBinder needs Fields, and the Controller constructor attaches
  ''' handlers from Fields to BusinessLogic methods, so both must exist first. The null checks stop
  ''' repeat calls from rebuilding them, and clearing IsInitialised makes the next Refresh do a full
  ''' load.
  ''' </summary>
  Public Overrides Sub Initialise(ByVal spawnParameters As WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = spawnParameters
    IsInitialised = False

    ClearAbortAndClose()
    DialogWidth = 620
    DialogHeight = 284
    ScreenTitle = "Copy Product Kit"

    Try
      'FIELDS
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me) 'This only needs to be loaded once, but needs _fields to be already set
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

    Catch ex As ZALRONOR.Common.Structures.ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me, , , "Initialise")
      End If
    End Try

  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    With Me.Fields

      'FIELD NODES
      .ClientIDComboBox.ControlPermissions.ApplyPermissionType()
      .ClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()

      .EndClientIDComboBox.ControlPermissions.ApplyPermissionType()
      .EndClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()

      .NewProductNameTextBox.ControlPermissions.ApplyPermissionType()
      .NewProductNameTextBox_Label.ControlPermissions.ApplyPermissionType()

      'TOOLBAR COMMANDS
      .MainSaveButton.ControlPermissions.ApplyPermissionType()

    End With
  End Sub

  ''' <summary>
  ''' Events are suppressed while the cached lists are cleared. IsInitialised is set only at the
  ''' end, so the Refresh here does a full load.
  ''' </summary>
  Public Overrides Sub ShowScreen()
    WinForms.Settings.WFSV.IsSuppressEvents = True

    'RESET SCREEN DATA
    SCREENDATA.CacheItem = Nothing

    'RESET FIELD NODE SCREEN DATA
    SCREENDATA.ClientIDComboBox_CACHEITEM = Nothing
    SCREENDATA.EndClientIDComboBox_CACHEITEM = Nothing

    WinForms.Settings.WFSV.IsSuppressEvents = False

    'SCREEN LOAD EVENT
    Refresh()

    'BUTTONS
    DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
    DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl

    'DATABINDER CONTROL INITIAL VALUES
    DataBinder.SetControlInitialValues()

    IsInitialised = True

  End Sub

  Public Overrides Sub Refresh()

    Try
      'LOAD CONTROLS AND RESET GUI STATES
      If Not (IsInitialised AndAlso Not (_dataBinder.IsDirty)) OrElse Not (SCREENDATA.IsValid) Then _dataBinder.RefreshControls()

      'PREPARE SCREEN
      IsContentShowing = True
      _businessLogic.Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.InitialDisplay)

      _businessLogic.RefreshState()
      SelectInitialControl()

      'REFRESH THE MENU ITEMS IF REQUIRED
      If RENNONOR.IsRefreshMenuCount Then
        MainForm.RefreshMenuItems()
      End If

    Catch ex As ZALRONOR.Common.Structures.ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me, , , "Refresh")
      End If
    End Try
  End Sub

  Public Overrides Function GetScreenView() As WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen
  End Function

  Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

#End Region

#Region "Select Control Helper Methods"

  ''' <summary>
  ''' Falls back to the dialog's first tab stop when no InitialControl is set.
  ''' </summary>
  Public Overrides Sub SelectInitialControl()
    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      SelectFirstControl()
    End If
  End Sub

  Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
    ' The flags select tab stops only, include nested controls and wrap at the ends.
    Screen.SelectNextControl(currentControl, isForward, True, True, True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Starting from the dialog itself selects its first tab stop.
    Screen.SelectNextControl(Screen, True, True, True, True)
  End Sub

#End Region

End Class

End Namespace
