' Wires up a two-factor access-code dialog. It owns one each of Fields, DataBinder, BusinessLogic,
' Controller and View, and passes itself to each so they can reach one another through it. The
' expected call order is Initialise, then ShowScreen. ShowScreen runs Refresh, sets the form's
' accept and cancel buttons to Continue and Back, and only then marks IsInitialised. Refresh
' reloads controls while the screen is uninitialised or dirty, runs the one-time post-initialise
' setup, and recomputes permissions. A failure in Initialise or Refresh sets the abort state and
' raises a critical error through the main form.
Imports ZALRONOR.Common.Helpers
Imports System.Windows.Forms
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels

Namespace Login_TwoFactorValidate.Editor
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' While False, the next Refresh reloads every field from SpawnParameters and reruns
        ''' PostInitialise_Action. BusinessLogic clears it on save to force that reload.
        ''' </summary>
        Public Property IsInitialised As Boolean = False
        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' When True, which is the default, saving closes the dialog with OK. IsResetOnSave is
        ''' consulted only when the dialog does not close.
        ''' </summary>
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' Resets the initialised and abort states before building parts. The Is Nothing guards
        ''' keep existing instances if Initialise is called again, so only the first call creates
        ''' them.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

            Me.SpawnParameters = spawnParameters

            Me.IsInitialised = False
            Me.ClearAbortAndClose()

            Me.DialogWidth = 620
            Me.DialogHeight = 333
            Me.ScreenName = "Login_TwoFactorValidate.Editor"
            Me.ScreenTitle = "Access Code"

            Try

                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

            Catch scrEx As ZALRONOR.Common.Structures.ScreenDataException
                Me.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)

            Catch ex As Exception
                Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, Nothing, ex)

            Finally

                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Applies each control's configured permission to its on-screen state. Later changes go
        ''' through the ModalPermissionType values set in BusinessLogic.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields

                .AccessCodeTextBox.ControlPermissions.ApplyPermissionType()
                .AccessCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .IsTrustDeviceCheckBox.ControlPermissions.ApplyPermissionType()
                .IsTrustDeviceCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        Public Overrides Sub ShowScreen()

            WFSV.IsSuppressEvents = True
            WFSV.IsSuppressEvents = False

            ' Refresh must run before IsInitialised becomes True, so the first pass loads spawn
            ' values and runs the post-initialise setup.
            Refresh()

            ' Setting AcceptButton and CancelButton lets Enter trigger Continue and Escape trigger
            ' Back across the whole form.
            DirectCast(Me.DialogForm, Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
            DirectCast(Me.DialogForm, Form).CancelButton = Me.Fields.MainCancelButton.ButtonControl

            Me.Fields.MainSaveButton.Caption = "Continue"
            Me.Fields.MainCancelButton.Caption = "Back"

            Me.DataBinder.SetControlInitialValues()

            ' Set last, so any Refresh during ShowScreen still treats the screen as new.
            Me.IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()

            Try
                ' Once initialised, RefreshControls only clears IsDirty, because all of its
                ' loading is guarded by IsInitialised.
                If Not Me.IsInitialised OrElse _dataBinder.IsDirty Then
                    _dataBinder.RefreshControls()
                End If

                Me.IsContentShowing = True

                ' The post-initialise setup is skipped after the first completed show, unless a
                ' save has cleared IsInitialised.
                If Not Me.IsInitialised Then
                    _businessLogic.PostInitialise_Action()
                End If

                _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)

                Me.SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

            Catch scrEx As ZALRONOR.Common.Structures.ScreenDataException
                Me.SetAbortAndClose(scrEx.ErrorType, scrEx.Message, Nothing, scrEx.ParameterText, scrEx.UserErrorMessage)

            Catch ex As Exception
                Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, Nothing, ex)

            Finally

                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub


        ''' <summary>
        ''' InitialControl is the access-code box, set in PostInitialise_Action. If it was never
        ''' set, focus falls back to the first tab stop.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()

            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                Me.SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' The arguments request tab stops only, include nested containers, and wrap around at the
        ''' ends.
        ''' </summary>
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        ''' <summary>
        ''' Starting from the form itself selects its first tab stop. A text box landing there has
        ''' its selection reset.
        ''' </summary>
        Friend Sub SelectFirstControl()
            Me.Screen.SelectNextControl(Me.Screen, True, True, True, True)
            If TypeOf Me.Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                DirectCast(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

#Region " Screen Elements "

        ''' <summary>
        ''' Typed as Object, so members used on it such as ActiveControl and SelectNextControl
        ''' resolve late-bound at runtime.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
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
                Return DirectCast(_fields, Fields)
            End Get
        End Property

        ''' <summary>
        ''' True only when the focused control's Name is exactly "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Me.Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

    End Class

End Namespace
