' Runs the role-permission editor dialog. Initialise creates Fields, DataBinder, BusinessLogic,
' Controller and View, and hands each of them this configuration so they can reach one another
' through its properties. ShowScreen clears the shared SCREENDATA caches, calls Refresh to load
' the controls and apply permissions, and then sets IsInitialised. Once IsInitialised is set,
' later refreshes can skip reloading. Any exception in Initialise or Refresh goes through
' SetAbortAndClose and is reported once through MainForm.ScreenCriticalError.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces

Namespace DBUserRoleSecurity.Editor
Public Class Configuration
Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Each collaborator is built only while it is still Nothing, so calling Initialise again
    ''' reuses the existing instances instead of replacing them.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#Region " Base Configuration Overrides and required implementations"

    ''' <summary>
    ''' Stays False until ShowScreen finishes. While it is False, RefreshControls blanks the
    ''' controls and takes the record ID from SpawnParameters, and Refresh always reloads.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters

    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
        ' The DirectCast runs before the Try, so a spawn-parameter object of another type throws
        ' InvalidCastException straight to the caller without setting the abort state.
        Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
        Me.IsInitialised = False
        Me.ClearAbortAndClose()

        '-- Set Form Size and Screen Title here... --
        Me.DialogWidth = 420
        Me.DialogHeight = 284
        Me.ScreenTitle = "Role Permission"

        Try

            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            ' The Controller constructor reads Fields and BusinessLogic to attach its handlers, so
            ' both must exist before this line.
            If _controller Is Nothing Then _controller = New Controller(Me)

            If _view Is Nothing Then _view = New View(Me)

        Catch ex1 As ScreenDataException
            Me.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex2.Message, ex2.StackTrace)
        Finally
            ' Finally runs after whichever Catch fired, so the critical-error screen is raised
            ' once whatever the exception was.
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Covers every control that Fields assigns to a security group; the close button and header
    ''' labels have none and are left out.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            .PermissionTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .PermissionTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .SecurityGroupNameTextBox.ControlPermissions.ApplyPermissionType()
            .SecurityGroupNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .UserRoleNameTextBox.ControlPermissions.ApplyPermissionType()
            .UserRoleNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
        ' With CacheItem set to Nothing, SCREENDATA.IsValid returns False, which forces the
        ' Refresh below to reload from the data layer.
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.PermissionTypeIDComboBox_CACHEITEM = Nothing
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

        ' Runs while IsInitialised is still False, so RefreshControls takes its first-load branch.
        Me.Refresh()

        '-- Set Button Accept and Cancels... --
        Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
        Me.DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl

        'Set Control Initial Values...
        Me.DataBinder.SetControlInitialValues()

        Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
        Try
            ' Reloads when the screen is not initialised, or has unsaved changes, or the caches
            ' are stale. Example: initialised and clean gives Not(True And True) = False, so
            ' IsValid decides. Because of OrElse, IsValid, which can null out stale caches, is
            ' only evaluated in that clean, initialised case.
            If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()

            Me.IsContentShowing = True

            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Show_Method_Call)

            _businessLogic.RefreshState()

            Me.SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch ex1 As ScreenDataException
            Me.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex2.Message, ex2.StackTrace)
        Finally
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()

        '-- Set the initial focus to the default control (if any)... --------------------------
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.[Select]()
        Else
            Me.SelectFirstControl()
        End If

    End Sub

    '-- Move focus to next control... -----------------------------------------------------------
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' The Screen property has no type, so this call is late-bound. The arguments are forward,
        ' tab-stop controls only, nested children included and wrapping at the end.
        Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    '-- Focus to first control... ---------------------------------------------------------------
    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects its first tab-stop child.
        Me.Screen.SelectNextControl(Me.Screen, True, True, True, True)
    End Sub

#End Region '-- Base Configuration Overrides and required implementations

    Friend ReadOnly Property Screen


        Get
            Return Me.DialogForm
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
            Return _fields
        End Get
    End Property

End Class
End Namespace
