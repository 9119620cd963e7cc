' Builds and runs the Copy Quote editor dialog. It owns the fields, data binder, business logic,
' controller and view, creates them in Initialise, and drives loading, permissions and focus. The
' expected order is Initialise, then ShowScreen, which clears cached lookup data, calls Refresh
' and marks the screen initialised. Later Refresh calls reload the controls only when the data is
' dirty, invalid or not yet initialised. By default the dialog closes after a successful save
' instead of resetting.
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings

Namespace QuoteCopy.Editor
' Non-Standard Generation Options:
' CloseOnSaveButton: 1
' ResetOnSaveButton: 0
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

#Region " Constructors "
  Public Sub New()
    ' Starts uninitialised so that the first Refresh always reloads the controls.
    Me.IsInitialised = False
    Me.IsCloseOnSave = True  ' DEFAULT TO TRUE: CLOSE AFTER SAVE
    Me.IsResetOnSave = False ' DEFAULT FALSE SINCE IsCloseOnSave = true 
  End Sub
#End Region

#Region " Fields "
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
#End Region

#Region " Properties "
  Public Property IsInitialised As Boolean
  Public Property SpawnParameters As SpawnParameters

  Friend Property IsCloseOnSave As Boolean
  Friend Property IsResetOnSave As Boolean

  ''' <summary>
  ''' Returned as Object, so calls on it such as SelectNextControl are late-bound against the dialog
  ''' form.
  ''' </summary>
  Friend ReadOnly Property Screen As Object
    Get
      Return Me.DialogForm
    End Get
  End Property
  Friend ReadOnly Property BusinessLogic As BusinessLogic
    Get
      Return Me._businessLogic
    End Get
  End Property
  Friend ReadOnly Property DataBinder As DataBinder
    Get
      Return Me._dataBinder
    End Get
  End Property
  ''' <summary>
  ''' Shadows the base Fields to expose the screen-specific Fields type over the same base storage.
  ''' </summary>
  Friend Shadows ReadOnly Property Fields As Fields
    Get
      Return DirectCast(Me._fields, Fields)
    End Get
  End Property
#End Region

#Region " Screen Initialise "
  ''' <summary>
  ''' Can run more than once: the sub-objects are created only if missing, while the abort state,
  ''' size, title and IsInitialised are reset on each call.
  ''' </summary>
  Public Overrides Sub Initialise(parameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = DirectCast(parameters, Screens.QuoteCopy.Editor.SpawnParameters)

    Me.IsInitialised = False

    Me.ClearAbortAndClose()

    Me.DialogWidth = 620
    Me.DialogHeight = 313

    Me.ScreenTitle = "Copy Quote"

    Try

      ' MUST INITIALISE FIELDS AND DATABINDER FIRST AS SUBMODULES RELY ON THESE 
      If Me._fields Is Nothing Then Me._fields = New Screens.QuoteCopy.Editor.Fields(Me)
      If Me._dataBinder Is Nothing Then Me._dataBinder = New Editor.DataBinder(Me)

      If Me._businessLogic Is Nothing Then Me._businessLogic = New Editor.BusinessLogic(Me)
      If Me._controller Is Nothing Then Me._controller = New Editor.Controller(Me)
      If Me._view Is Nothing Then Me._view = New Editor.View(Me)

    Catch ex As Structures.ScreenDataException
      Me.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
    End Try
  End Sub
#End Region

#Region " Screen Initial Permissions "
  Public Overrides Sub ApplyInitialPermissions()
    With Me.Fields

    ' QUOTE

    .ClientIDComboBox.ControlPermissions.ApplyPermissionType()
    .ClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
    .QuoteByUIDComboBox.ControlPermissions.ApplyPermissionType()
    .QuoteByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
    .QuoteDateDatePicker.ControlPermissions.ApplyPermissionType()
    .QuoteDateDatePicker_Label.ControlPermissions.ApplyPermissionType()


    ' QUOTECONTACT

    .ClientContactIDComboBox.ControlPermissions.ApplyPermissionType()
    .ClientContactIDComboBox_Label.ControlPermissions.ApplyPermissionType()


    ' BUTTONS

    .MainSaveButton.ControlPermissions.ApplyPermissionType()

    End With
  End Sub
#End Region

#Region " Screen Show "
  Public Overrides Sub ShowScreen()

    ' Events are suppressed while the cached lookup results are dropped, so the Refresh that
    ' follows fetches fresh data.
    WFSV.IsSuppressEvents = True

    ' CLEANUP ALL CACHED DATA 
    SCREENDATA.CacheItem = Nothing

    SCREENDATA.ClientIDComboBox_CACHEITEM = Nothing
    SCREENDATA.QuoteByUIDComboBox_CACHEITEM = Nothing
    SCREENDATA.ClientContactIDComboBox_CACHEITEM = Nothing

    WFSV.IsSuppressEvents = False

    Me.Refresh()

    ' Enter and Esc on the dialog now trigger the Save and Cancel button controls.
    Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
    Me.DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl

    ' SET INITIAL VALUES
    Me.DataBinder.SetControlInitialValues()

    ' Set last so that the Refresh above, which runs while still uninitialised, reloads the
    ' controls.
    Me.IsInitialised = True

  End Sub
#End Region

#Region " Screen Refresh "
  Public Overrides Sub Refresh()
    Try
      ' Reuses the loaded data only when the screen is initialised, not dirty, and SCREENDATA
      ' reports valid. For example, after a client change marks the binder dirty, the next Refresh
      ' reloads the controls.
      If (Me.IsInitialised = True AndAlso _dataBinder.IsDirty = False) AndAlso
        SCREENDATA.IsValid() Then
      Else
        Me._dataBinder.RefreshControls()
      End If

      Me.IsContentShowing = True

      ' SET MODAL PERMISSION LEVELS BASED ON DATA LOADED
      Me._businessLogic.Main_RefreshControlPermissions(UserInteractionType.Initial)

      ' RESET AND RE-APPLY DYNAMIC PERMISSIONS
      Me._businessLogic.RefreshState()

      Me.SelectInitialControl()

      If Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

    Catch ex As Structures.ScreenDataException
      Me.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
    End Try
  End Sub
#End Region

#Region " Screen GetView "
  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return Me._view.CreateScreen()
  End Function
#End Region

#Region " Screen KeyDown "
  Public Overrides Sub KeyDown(key As KeyEventArgs)
    Me._businessLogic.KeyDown(key)
  End Sub
#End Region

#Region " SelectInitialControl "
  ''' <summary>
  ''' Focus goes to InitialControl when one is set, otherwise to the dialog's first tab stop.
  ''' </summary>
  Public Overrides Sub SelectInitialControl()
    If Me.InitialControl IsNot Nothing Then
      Me.InitialControl.Focus()
      Me.InitialControl.Select()
    Else
      Me.SelectFirstControl()
    End If
  End Sub
#End Region

#Region " SelectNextControl "
  Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
    ' wrap:=True lets F8 move from the last tab stop to the first, and F7 from the first to the
    ' last.
    Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub
#End Region

#Region " SelectFirstControl "
  Friend Sub SelectFirstControl()
    ' Passing the form itself as the starting control makes the forward search land on its first
    ' tab stop.
    Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub
#End Region

End Class
End Namespace
