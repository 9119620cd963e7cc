' Sets up and drives the user editor dialog. Initialise builds the Fields, DataBinder,
' BusinessLogic, Controller and View objects, and each of them receives this configuration.
' ShowScreen clears the cached SCREENDATA items, runs a first Refresh, and then marks the screen
' as initialised. Refresh reloads the controls through the DataBinder when needed, then has
' BusinessLogic reapply permissions and state and sets the subtitle. IsInitialised,
' DataBinder.IsDirty and SCREENDATA validity together decide whether a refresh reloads data.
' Failures in Initialise and Refresh become an abort-and-close state that is reported to MainForm.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings

Namespace DBUser.Editor

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Stays False until ShowScreen finishes. While it is False, DataBinder.RefreshControls blanks
    ''' every field and takes DBUserID from SpawnParameters.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters

    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Returns DialogForm typed as Object, so calls through it, such as SelectNextControl, are
    ''' bound at run time.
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

    Friend ReadOnly Property Fields As Fields
        Get
            Return DirectCast(Me._Fields, Fields)
        End Get
    End Property

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        ' The cast throws InvalidCastException if another ISpawnParameters type is passed. It runs
        ' before the Try, so that error is not turned into an abort.
        Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
        Me.IsInitialised = False

        ' Clears any earlier abort flag, so the Finally below reports only failures from this run.
        Me.ClearAbortAndClose()
        Me.DialogWidth = 620
        Me.DialogHeight = 574

        Me.ScreenTitle = "User"

        Try
            ' Fields is built first because Controller reads Fields and BusinessLogic from this
            ' configuration. The Nothing checks keep existing objects if Initialise runs again, so
            ' a second Controller does not attach its handlers twice.
            If Me._Fields Is Nothing Then Me._Fields = New Fields(Me)
            If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
            If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
            If Me._controller Is Nothing Then Me._controller = New Controller(Me)
            If Me._view Is Nothing Then Me._view = New View(Me)
        Catch screenDataEx As ScreenDataException
            Me.SetAbortAndClose(screenDataEx.ErrorType, screenDataEx.Message, screenDataEx.ParameterText, screenDataEx.UserErrorMessage)
        Catch ex As Exception
            Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\DBUser\DBUser.Editor\Configuration.vb", "Initialise")
        End Try
    End Sub

    ''' <summary>
    ''' Each editable control and its label, plus Save and Delete, applies its own permission type.
    ''' MainCancelButton gets no call here.
    ''' </summary>
    Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            .DisplayNameTextBox.ControlPermissions.ApplyPermissionType()
            .DisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .EmailAddressTextBox.ControlPermissions.ApplyPermissionType()
            .EmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
            .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
            .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .IsTestSystemUserCheckBox.ControlPermissions.ApplyPermissionType()
            .IsTestSystemUserCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .OfficePhoneTextBox.ControlPermissions.ApplyPermissionType()
            .OfficePhoneTextBox_Label.ControlPermissions.ApplyPermissionType()
            .TeamRoleIDComboBox.ControlPermissions.ApplyPermissionType()
            .TeamRoleIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .UserInitialsTextBox.ControlPermissions.ApplyPermissionType()
            .UserInitialsTextBox_Label.ControlPermissions.ApplyPermissionType()
            .UserNameTextBox.ControlPermissions.ApplyPermissionType()
            .UserNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .UserRoleIDComboBox.ControlPermissions.ApplyPermissionType()
            .UserRoleIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .UserSignatureTextBox.ControlPermissions.ApplyPermissionType()
            .UserSignatureTextBox_Label.ControlPermissions.ApplyPermissionType()

            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Overrides Sub ShowScreen()
        ' Events are suppressed only while the cache slots are cleared; Refresh then reloads them.
        WFSV.IsSuppressEvents = True

        SCREENDATA.CacheItem = Nothing
        SCREENDATA.TeamRoleIDComboBox_CACHEITEM = Nothing
        SCREENDATA.UserRoleIDComboBox_CACHEITEM = Nothing

        WFSV.IsSuppressEvents = False

        ' IsInitialised is still False from Initialise at this point, so this first Refresh always
        ' calls RefreshControls for a full load.
        Me.Refresh()

        ' Enter triggers Save and Escape triggers Cancel through the form's accept and cancel
        ' buttons.
        Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
        Me.DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl

        Me.DataBinder.SetControlInitialValues()

        ' Set last so the load above counts as uninitialised; later refreshes keep the current
        ' DBUserID.
        Me.IsInitialised = True
    End Sub

    Overrides Sub Refresh()
        Try
            ' Reloads when the screen is not yet initialised, when IsDirty is True, or when
            ' SCREENDATA.IsValid() returns False. For example, with IsInitialised True, IsDirty
            ' False and valid data, the reload is skipped and the controls keep their values.
            If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
                _dataBinder.RefreshControls()
            End If

            Me.IsContentShowing = True

            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)

            Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()

            _businessLogic.RefreshState()

            Me.SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch screenDataEx As ScreenDataException
            ' A ScreenDataException, which DataBinder throws when a fetch fails or does not return
            ' exactly one row, keeps its own error type and user message.
            Me.SetAbortAndClose(screenDataEx.ErrorType, screenDataEx.Message, screenDataEx.ParameterText, screenDataEx.UserErrorMessage)
        Catch ex As Exception
            Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\DBUser\DBUser.Editor\Configuration.vb", "Refresh")
        End Try
    End Sub

    Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Overrides Sub SelectInitialControl()
        ' Falls back to the first tab stop on the dialog when no InitialControl is set.
        If Not Me.InitialControl Is Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            Me.SelectFirstControl()
        End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' wrap:=True moves from the last tab stop back to the first, and nested:=True includes
        ' controls inside child containers.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Passing the dialog itself as the starting control makes the search begin at its first
        ' tab stop.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

End Class

End Namespace
