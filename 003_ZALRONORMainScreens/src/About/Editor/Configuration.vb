' Owns the About dialog's parts and drives its lifecycle. Initialise builds the fields, binder,
' logic, controller and view. ShowScreen then calls Refresh while IsInitialised is still False, so
' the binder blanks the fields and PostInitialise_Action fills them. After that IsInitialised
' becomes True, and later refreshes rebind only when the binder reports dirty data. Failures in
' Initialise or Refresh are recorded with SetAbortAndClose and reported to the main form as a
' critical screen error.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings

Namespace About.Editor
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Property IsInitialised As Boolean
    Public Property SpawnParameters As SpawnParameters
    Friend Property IsCloseOnSave As Boolean
    Friend Property IsResetOnSave As Boolean

    Public Sub New()
      IsInitialised = False
      IsCloseOnSave = True
      IsResetOnSave = False
    End Sub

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

    ''' <summary>
    ''' Hides the base Fields member with this screen's typed field set. It reads the inherited
    ''' _fields that Initialise creates, so it is Nothing before Initialise runs.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return _fields
      End Get
    End Property

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      Me.SpawnParameters = spawnParameters
      IsInitialised = False

      ' Clears any abort state from an earlier attempt, so the Finally block reports only failures
      ' from this call.
      ClearAbortAndClose()
      DialogWidth = 490
      DialogHeight = 407
      ScreenTitle = "About"
      Try
        ' Each part is created only when it is missing, so calling Initialise again reuses the
        ' existing instances.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)
      Catch ex As ScreenDataException
        SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
      End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .AppVersionTextBox.ControlPermissions.ApplyPermissionType()
        .AppVersionTextBox_Label.ControlPermissions.ApplyPermissionType()
        .DatabaseNameTextBox.ControlPermissions.ApplyPermissionType()
        .DatabaseNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .DLLVersionTextBox.ControlPermissions.ApplyPermissionType()
        .DLLVersionTextBox_Label.ControlPermissions.ApplyPermissionType()
        .EmailingTextBox.ControlPermissions.ApplyPermissionType()
        .EmailingTextBox_Label.ControlPermissions.ApplyPermissionType()
        .LogoPictureBox.ControlPermissions.ApplyPermissionType()
        .LogoPictureBox_Label.ControlPermissions.ApplyPermissionType()
        .ServerNameTextBox.ControlPermissions.ApplyPermissionType()
        .ServerNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()
      WFSV.IsSuppressEvents = True
      WFSV.IsSuppressEvents = False
      Refresh()
      ' Makes the Escape key press the close button, which is captioned OK because the screen has
      ' nothing to save.
      DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

      Fields.MainCancelButton.Caption = "OK"

      DataBinder.SetControlInitialValues()
      IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        ' On the first pass IsInitialised is False, so the controls are blanked before
        ' PostInitialise_Action fills them. Reversing these steps would wipe the filled values.
        If Not IsInitialised OrElse _dataBinder.IsDirty Then
          _dataBinder.RefreshControls()
        End If
        IsContentShowing = True
        If Not IsInitialised Then _businessLogic.PostInitialise_Action()
        SelectInitialControl()
        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
      Catch ex As ScreenDataException
        SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
      End If
    End Sub

    ''' <summary>
    ''' Screen is typed Object, so this call is late-bound to the dialog's SelectNextControl. With
    ''' wrap on, moving forward from the last tab stop returns to the first.
    ''' </summary>
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub


  End Class
End Namespace
