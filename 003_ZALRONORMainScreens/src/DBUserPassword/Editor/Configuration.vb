' Sets up and refreshes the change-password dialog, creating its fields, data binder, business
' logic, controller and view, and exposing them to one another. Initialise resets state, sizes the
' dialog and builds each part only if it is missing. ShowScreen then refreshes, wires Enter and
' Escape to Save and Cancel, loads initial values and marks the screen initialised. Refresh
' reloads controls when needed, reruns the permission and state updates, and is also called after
' a save.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports ZALRONOR.Common.Helpers


Namespace DBUserPassword.Editor
Public Class Configuration
    Inherits Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters

#Region "Properties"
    ''' <summary>
    ''' By default a successful save closes the dialog with OK and does not reset the screen.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Declared without a type, so it returns Object, and calls made through it, such as
    ''' SelectNextControl, are late-bound against the dialog form.
    ''' </summary>
    Friend ReadOnly Property Screen() 'object
        Get
            Return DialogForm
        End Get
    End Property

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

    Friend ReadOnly Property Fields() As Fields
        Get
            Return _fields
        End Get
    End Property
#End Region

    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters

        ' Cleared so the next Refresh reloads the controls and reruns PostInitialise_Action.
        IsInitialised = False

        ClearAbortAndClose()

        DialogWidth = 420
        DialogHeight = 313
        ScreenTitle = "Change Password"

        Try
            ' Parts are created in this order because Controller attaches handlers to Fields and
            ' BusinessLogic, so both must already exist. A repeat Initialise keeps the instances
            ' it already has.
            If _fields Is Nothing Then
                _fields = New Fields(Me)
            End If
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
        Catch ex_ScreenData As Common.Structures.ScreenDataException
            SetAbortAndClose(ex_ScreenData.ErrorType, ex_ScreenData.Message, ex_ScreenData.ParameterText, ex_ScreenData.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Applies each control's permission type to the control itself: the four text boxes, their
    ''' labels, and Save.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields

            .UserNameTextBox.ControlPermissions.ApplyPermissionType()

            .UserNameTextBox_Label.ControlPermissions.ApplyPermissionType()

            .Confirm_New_PasswordTextBox.ControlPermissions.ApplyPermissionType()

            .Confirm_New_PasswordTextBox_Label.ControlPermissions.ApplyPermissionType()

            .Enter_Current_PasswordTextBox.ControlPermissions.ApplyPermissionType()

            .Enter_Current_PasswordTextBox_Label.ControlPermissions.ApplyPermissionType()

            .UserPasswordTextBox.ControlPermissions.ApplyPermissionType()

            .UserPasswordTextBox_Label.ControlPermissions.ApplyPermissionType()

            .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With
    End Sub
    Public Overrides Sub ShowScreen()

        ' Events are suppressed only while the cached item is cleared.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        WFSV.IsSuppressEvents = False

        Refresh()

        ' Enter then clicks Save, and Escape clicks Cancel.
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl


        DataBinder.SetControlInitialValues()
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try

            ' Controls reload when the screen is not yet initialised, when the binder is dirty, or
            ' when the screen data is invalid; an initialised, clean, valid screen keeps what is
            ' shown. For example, after a save that cleared IsInitialised, the first condition
            ' holds and the controls reload.
            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse
               Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()

            IsContentShowing = True

            If Not IsInitialised Then _businessLogic.PostInitialise_Action()

            ' Permissions are recomputed after any reload so Save reflects the values now shown.
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ProgrammaticallyInitiated)

            _businessLogic.RefreshState()

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If


        Catch ex_ScreenData As Common.Structures.ScreenDataException
            SetAbortAndClose(ex_ScreenData.ErrorType, ex_ScreenData.Message, ex_ScreenData.ParameterText, ex_ScreenData.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
        End Try
    End Sub
    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control,
                               ByVal isForward As Boolean)
        ' Because wrap is on, F8 past the last tab stop returns to the first, and F7 from the
        ' first goes to the last.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects its first tab-stop control.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

End Class
End Namespace
