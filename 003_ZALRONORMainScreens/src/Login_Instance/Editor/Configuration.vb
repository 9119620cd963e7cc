' Holds the login dialog's state, builds its parts and drives the screen lifecycle defined by the
' base configuration. Initialise creates Fields, DataBinder, BusinessLogic, Controller and View
' once each. ShowScreen runs the first Refresh, wires the form's accept and cancel buttons and
' then marks the screen initialised. Refresh refills the controls on the first run or when dirty,
' runs the one-time post-initialise step while IsInitialised is False, and recomputes button
' permissions. Failures in Initialise or Refresh set an abort-and-close state that is reported to
' the main form.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings

Namespace Login_Instance.Editor

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration


        ' **** Fields

#Region "Private Fields"
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
#End Region

        ''' <summary>
        ''' With these defaults, OK sets the dialog result and the reset-on-save path is skipped.
        ''' </summary>
        Public Sub New()
            Me.IsInitialised = False
            Me.IsCloseOnSave = True
            Me.IsResetOnSave = False

        End Sub

        ' **** Properties

#Region " IsInitialised "
        ''' <summary>
        ''' False until ShowScreen finishes; while it is False, Refresh clears and refills the
        ''' controls and runs PostInitialise_Action, and the save handler sets it back to False to
        ''' force that again.
        ''' </summary>
        Public Property IsInitialised As Boolean
#End Region

#Region " SpawnParameters "
        ''' <summary>
        ''' Source of the initial user name and app instance that RefreshControls loads.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters
#End Region
#Region " IsCloseOnSave "
        Friend Property IsCloseOnSave As Boolean

#End Region

#Region " IsResetOnSave "
        Friend Property IsResetOnSave As Boolean

#End Region

        ' **** Shortcuts

#Region " Screen "
        ''' <summary>
        ''' Typed as Object, so the SelectNextControl calls below are bound to the dialog form at
        ''' run time.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            Get
                Return DialogForm
            End Get
        End Property
#End Region


#Region "BusinessLogic"
        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property
#End Region

#Region "DataBinder"
        Friend ReadOnly Property DataBinder() As DataBinder
            Get
                Return _dataBinder
            End Get

        End Property

#End Region

#Region "Fields"
        ''' <summary>
        ''' Casts the base class's _fields, which Initialise fills with this screen's Fields.
        ''' </summary>
        Friend Overloads ReadOnly Property Fields As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property
#End Region

        ' **** Configuration Functions

#Region " Initialise "
        ''' <summary>
        ''' Calling this again reuses the parts already built and only resets SpawnParameters,
        ''' IsInitialised, the abort state and the dialog settings.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            Me.IsInitialised = False
            ClearAbortAndClose()

            DialogWidth = 370
            DialogHeight = 313
            ScreenTitle = "Login"
            Try

                ' Creation order matters: Controller's constructor reads Fields and BusinessLogic
                ' to attach its handlers, so both must exist before it is built.
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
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

            Catch aEx As Structures.ScreenDataException
                SetAbortAndClose(aEx.ErrorType, aEx.Message, aEx.ParameterText, aEx.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally

                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub
#End Region

#Region " ApplyInitialPermissions "
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .PasswordNameTextBox.ControlPermissions.ApplyPermissionType

                .PasswordNameTextBox_Label.ControlPermissions.ApplyPermissionType

                .UserNameTextBox.ControlPermissions.ApplyPermissionType

                .UserNameTextBox_Label.ControlPermissions.ApplyPermissionType

                .VersionTextBox.ControlPermissions.ApplyPermissionType
                .VersionTextBox_Label.ControlPermissions.ApplyPermissionType
                .AppInstanceComboBox.ControlPermissions.ApplyPermissionType
                .AppInstanceComboBox_Label.ControlPermissions.ApplyPermissionType
                .MainSaveButton.ControlPermissions.ApplyPermissionType


            End With

        End Sub
#End Region

#Region " ShowScreen "
        ''' <summary>
        ''' Refresh runs while IsInitialised is still False, so the first display fills the controls
        ''' and runs PostInitialise_Action; only afterwards is IsInitialised set True.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            WFSV.IsSuppressEvents = True
            WFSV.IsSuppressEvents = False
            Refresh()
            ' Mapping the form's accept and cancel buttons lets Enter and Escape reach OK and
            ' Cancel from any control.
            DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
            DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl
            Fields.MainSaveButton.Caption = "OK"

            DataBinder.SetControlInitialValues()
            IsInitialised = True

        End Sub
#End Region

#Region " Refresh "
        Public Overrides Sub Refresh()
            Try
                ' Example: after the first show with nothing edited, IsInitialised is True and
                ' IsDirty False, so the controls are not refilled and only permissions and focus
                ' are refreshed.
                If IsInitialised = False OrElse _dataBinder.IsDirty Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True


                If IsInitialised = False Then BusinessLogic.PostInitialise_Action()
                ' Permissions are recomputed after the controls are filled, so the OK state
                ' reflects the loaded values.
                BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ScreenInitialized)
                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()

                End If

            Catch aEx As Structures.ScreenDataException
                SetAbortAndClose(aEx.ErrorType, aEx.Message, aEx.ParameterText, aEx.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally

                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub
#End Region

#Region " GetScreenView "
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen
        End Function
#End Region

#Region " KeyDown "
        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)

        End Sub
#End Region


#Region " SelectInitialControl "
        ''' <summary>
        ''' Falls back to the first tab-stop control on the form when no initial control is set.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub
#End Region

        ' **** SelectNextControl

#Region " SelectNextControl "
        Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
            ' With wrap on, moving past the last tab stop returns to the first and moving back
            ' from the first goes to the last; controls nested in containers are included.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
#End Region

#Region " Screen.SelectFirstControl "
        Friend Sub SelectFirstControl()
            ' Starting from the form itself with forward True selects its first tab-stop control.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
#End Region

    End Class

End Namespace
