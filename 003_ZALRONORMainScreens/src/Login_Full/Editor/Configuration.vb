' Sets up and drives the login editor screen. Initialise records the spawn parameters, sizes and
' titles the dialog, and builds the fields, data binder, business logic, controller and view.
' ShowScreen then refreshes, wires Enter and Escape to the OK and Cancel buttons, and marks the
' screen initialised. Refresh reloads the controls, reapplies permissions and focuses the starting
' control. Failures in Initialise and Refresh become an abort state that is reported to the main
' form.
#Region " Imports "

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Cache
Imports ZALRONOR.Common.Constants
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings

#End Region

Namespace Login_Full.Editor

  Public Class Configuration
      Inherits RalnoRo.Winforms.Base.Configuration

    ''' <summary>
    ''' Stays False until the end of ShowScreen, so the Refresh that ShowScreen calls still counts
    ''' as the first load and pulls in the spawn values.
    ''' </summary>
    Public Property IsInitialised() As Boolean = False

    Public Property SpawnParameters() As SpawnParameters

    Friend Property IsCloseOnSave() As Boolean = True

    Friend Property IsResetOnSave() As Boolean = False

    Friend Shadows ReadOnly Property Screen() As Object
      Get
        Return Me.DialogForm
      End Get
    End Property

    Friend ReadOnly Property BusinessLogic() As BusinessLogic
      Get
        Return Me._businessLogic
      End Get
    End Property

    Friend ReadOnly Property DataBinder() As DataBinder
      Get
        Return Me._dataBinder
      End Get
    End Property

    Friend ReadOnly Property Fields() As Fields
      Get
        Return CType(Me._fields, Fields)
      End Get
    End Property

#Region " Declarations "

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region

#Region " Initialise "

    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

      Me.SpawnParameters = spawnParameters

      Me.IsInitialised = False

      ' Clears any abort flag left from an earlier run, so the Finally block reports only failures
      ' from this call.
      Me.ClearAbortAndClose()

      Me.DialogWidth = 370
      Me.DialogHeight = 342
      Me.ScreenTitle = "Login"

      Try

        ' Order matters here: the Controller constructor attaches handlers through Fields and
        ' BusinessLogic, so both must exist before it runs. Each object is created only when
        ' missing, so a repeated Initialise reuses them and does not attach the handlers twice.
        If Me._fields Is Nothing Then Me._fields = New Fields(Me)
        If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
        If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
        If Me._controller Is Nothing Then Me._controller = New Controller(Me)
        If Me._view Is Nothing Then Me._view = New View(Me)

      Catch ex As ScreenDataException
        ' Screen data errors keep their own error type and user message, while any other exception
        ' is recorded below as an unhandled screen error with its stack trace.
        Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, , , "Initialise")
      End Try

    End Sub

#End Region

    Public Overrides Sub ApplyInitialPermissions()

      With Me.Fields

        .DatabaseNameTextBox.ControlPermissions.ApplyPermissionType()
        .DatabaseNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .PasswordNameTextBox.ControlPermissions.ApplyPermissionType()
        .PasswordNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ServerNameTextBox.ControlPermissions.ApplyPermissionType()
        .ServerNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .UserNameTextBox.ControlPermissions.ApplyPermissionType()
        .UserNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .VersionTextBox.ControlPermissions.ApplyPermissionType()
        .VersionTextBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

#Region " ShowScreen "

    Public Overrides Sub ShowScreen()

      WFSV.IsSuppressEvents = True
      WFSV.IsSuppressEvents = False

      Me.Refresh()

      ' Enter now presses OK and Escape presses Cancel, through the form's standard accept and
      ' cancel buttons.
      Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
      Me.DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl

      Me.Fields.MainSaveButton.Caption = "OK"

      Me.DataBinder.SetControlInitialValues()

      Me.IsInitialised = True

    End Sub

#End Region

#Region " Refresh "

    Public Overrides Sub Refresh()

      Try

        ' On the first call IsInitialised is False, so the binder loads the spawn values. After an
        ' edit sets IsDirty, a later call runs RefreshControls again, but by then it only clears
        ' the dirty flag.
        If Not Me.IsInitialised _
        OrElse Me._dataBinder.IsDirty Then
          Me._dataBinder.RefreshControls()
        End If

        Me.IsContentShowing = True

        ' PostInitialise_Action runs only on the first refresh, before permissions are reapplied.
        If Not Me.IsInitialised Then Me._businessLogic.PostInitialise_Action()
        Me._businessLogic.Main_RefreshControlPermissions()

        Me.SelectInitialControl()

        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Catch ex As ScreenDataException
        Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, , , "Refresh")
      End Try

    End Sub

#End Region

#Region " GetScreenView "

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function

#End Region

#Region " Key Handler "

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
      Me._businessLogic.KeyDown(key)
    End Sub

#End Region

#Region " SelectControl "

    Public Overrides Sub SelectInitialControl()

      ' Falls back to the form's first tab stop when no initial control was set.
      If Not Me.InitialControl Is Nothing Then

        Me.InitialControl.Focus()
        Me.InitialControl.Select()

      Else

        Me.SelectFirstControl()

      End If

    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
      ' Moves only among tab-stop controls, includes nested ones, and wraps around past the last
      ' control.
      Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the form itself selects its first tab-stop control.
      Me.Screen.SelectNextControl(Me.Screen, True, True, True, True)
    End Sub

#End Region

  End Class

End Namespace
