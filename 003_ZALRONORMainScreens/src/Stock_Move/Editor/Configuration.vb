' Holds the stock-move editor's settings and shared state, and creates its parts: fields, data
' binder, business logic, controller and view. Initialise must run first. ShowScreen then clears
' cached screen data, refreshes, maps Enter and Esc to the save and cancel buttons, sets initial
' values and marks the screen initialised. Refresh reloads the controls unless the screen is
' initialised, clean and valid, then recomputes permissions and state through BusinessLogic. Key
' presses are forwarded to BusinessLogic, which calls back here for focus movement, the dialog
' form and the save options.
Imports System.Windows.Forms

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers

Imports RalnoRo.WinForms.Interfaces
Imports ZALRONOR.Common.Structures
Imports WFSV = RalnoRo.WinForms.Settings.WFSV

Imports ZALRONOR.Common.Constants

Namespace Stock_Move.Editor
Partial Public Class Configuration
Inherits RalnoRo.WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

#Region " Features "

#End Region	' Features

#Region " Parameters and Defaults "

  ''' <summary>
  ''' Stays False until ShowScreen finishes. While it is False, Refresh always reloads the controls.
  ''' </summary>
  Property IsInitialised As Boolean = False
  Property SpawnParameters As SpawnParameters

#End Region ' Parameters and Default

#Region " State "

  ''' <summary>
  ''' Together with IsResetOnSave, this decides what MainSaveButton_Click does after a successful
  ''' save: close with OK, or reload the screen.
  ''' </summary>
  Friend Property IsCloseOnSave as Boolean = True
  Friend Property IsResetOnSave as Boolean = False

#End Region ' State

#Region " Public Properties "

  ''' <summary>
  ''' Returned as Object, so calls made on it, such as SelectNextControl, are late-bound.
  ''' </summary>
  Friend ReadOnly Property Screen As Object
    Get
        Return DialogForm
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
      Return CType(_Fields, Fields)
    End Get
  End Property

#End Region ' Public Properties

#Region " Initialise "
  ''' <summary>
  ''' Initialises the configuration
  ''' </summary>
  Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = CType(spawnParameters, SpawnParameters)    

    ' Cleared so that the first Refresh after initialising reloads every control.
    IsInitialised = False

    ' Clears any earlier abort, so a stale flag does not make the Finally block below report a
    ' critical error.
    ClearAbortAndClose

    DialogWidth = 620
    DialogHeight = 371
    ScreenTitle = "Move Stock"

    Try
      ' Each part is created only once and is reused on later calls. Fields, DataBinder and
      ' BusinessLogic must exist before the Controller, because its constructor attaches
      ' BusinessLogic methods to Fields controls.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

      ' Pass in the MainDialog form.  
      'Form.Loaded of DataBinder class accesses controls on the main form too early.
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

    Catch ex As ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try 
  End Sub

#End Region ' Initialise


#Region " Apply initial permissions "
  '''
  '''  Any controls for which settings are overriden from base settings should be set here
  '''  as these also impact the base settings. i.e. without code in this sub all controls
  '''  in the screen will receive the settings of the base control
  '''
  Public Overrides Sub ApplyInitialPermissions()
    With Fields 
      .LocationNameTextBox.ControlPermissions.ApplyPermissionType
      .LocationNameTextBox_Label.ControlPermissions.ApplyPermissionType
      .ProductNameTextBox.ControlPermissions.ApplyPermissionType
      .ProductNameTextBox_Label.ControlPermissions.ApplyPermissionType
      .ProductOptionNameTextBox.ControlPermissions.ApplyPermissionType
      .ProductOptionNameTextBox_Label.ControlPermissions.ApplyPermissionType
      .StockLocationNameTextBox.ControlPermissions.ApplyPermissionType
      .StockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType
      .StockQtyTextBox.ControlPermissions.ApplyPermissionType
      .StockQtyTextBox_Label.ControlPermissions.ApplyPermissionType
      .ToStockLocationIDComboBox.ControlPermissions.ApplyPermissionType
      .ToStockLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType
      .MainSaveButton.ControlPermissions.ApplyPermissionType
    End With 
  End Sub
#End Region	' Apply initial permissions 

#Region " Show Screen "

  Public Overrides Sub ShowScreen()
    ' Events are flagged as suppressed only while the cached screen data is cleared, and are
    ' switched back on before Refresh runs.
    WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    SCREENDATA.ToStockLocationIDComboBox_CACHEITEM = Nothing
    WFSV.IsSuppressEvents = FALSE 
    ' IsInitialised is still False here, so this Refresh reloads all controls from the data
    ' binder.
    Refresh()
    ' Enter and Esc now press the save and cancel buttons. The save handler still checks the
    ' button's permission itself.
    DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
    DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

    DataBinder.SetControlInitialValues()
    ' Set last, so later Refresh calls skip reloading the controls while the data is clean and
    ' valid.
    IsInitialised = True
  End Sub

#End Region ' Show Screen

#Region " Refresh "

  Public Overrides Sub Refresh()
    Try
      ' Reloads the controls when the screen is not initialised, has unsaved edits, or has invalid
      ' screen data. Example: initialised and clean gives Not (True AndAlso True) = False, and
      ' with IsValid True the reload is skipped.
      If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
        _dataBinder.RefreshControls()
      End If
      IsContentShowing = True
      ' Order matters here: permissions are recomputed first, then state, then focus and menu
      ' items.
      _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Other)
      _businessLogic.RefreshState()    

      SelectInitialControl
      If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
    Catch ex As ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub
#End Region	' Refresh

#Region " Get Screen View "

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function

#End Region ' Get Screen View

#Region " KeyDownEvent "

  Public Overrides Sub KeyDown(key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

#End Region	' KeyDownEvent

#Region " Select Initial Control "

  Public Overrides Sub SelectInitialControl()
    If Not InitialControl Is Nothing Then
      InitialControl.Focus()
      InitialControl.Select     
    Else 
      SelectFirstControl()
    End If 
  End Sub

  Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
    ' With wrap set to True, moving forward past the last tab stop returns to the first, and
    ' moving backward from the first goes to the last.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True) 
  End Sub

  Friend Sub SelectFirstControl()
    ' Passing the form itself as the start control selects its first tab stop.
    Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True) 
  End Sub

#End Region ' Select Initial Control

End Class
End Namespace
