' Owns the stocktake editor's collaborators and drives the screen lifecycle that the base
' framework calls into. Initialise sets the dialog size and title, then builds Fields, DataBinder,
' BusinessLogic, Controller and View once each, in the order the later ones need. ShowScreen
' clears cached data and refreshes, and only then marks the screen initialised. As a result, the
' first Refresh loads blank controls with the spawn location. Refresh reloads controls when
' needed, then recomputes permissions, button state and focus, turning any error into
' abort-and-close.
Option Explicit On

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Settings

Namespace Stocktake.Editor

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        'Fields
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        'Constructors
        Public Sub New()
            IsInitialised = False
            ' By default a successful save closes the dialog rather than refreshing or resetting
            ' it.
            IsCloseOnSave = True
            IsResetOnSave = False
        End Sub

        'Properties
        Public Property IsInitialised As Boolean
        Public Property SpawnParameters As SpawnParameters
        Friend Property IsCloseOnSave As Boolean
        Friend Property IsResetOnSave As Boolean
        ''' <summary>
        ''' Shadows the base member so that the dialog form itself is used for focus navigation.
        ''' </summary>
        Friend Shadows ReadOnly Property Screen As Object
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
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                ' _fields is declared in the base class. This cast expects Initialise to have
                ' created it as this screen's Fields.
                Return CType(_fields, Fields)
            End Get
        End Property

        'Public methods'
        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            Me.IsInitialised = False

            ClearAbortAndClose()

            DialogWidth = 620
            DialogHeight = 255
            ScreenTitle = "Add Stocktake"

            Try
                ' Controller's constructor reads Fields and BusinessLogic to attach handlers, so
                ' both must exist before it. The Nothing guards stop a repeated Initialise from
                ' rebuilding objects or attaching handlers twice.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

            Catch exSD As Structures.ScreenDataException
                SetAbortAndClose(CType(exSD.ErrorType, Integer), exSD.Message, exSD.ParameterText, exSD.UserErrorMessage)
            Catch ex As System.Exception
                SetAbortAndClose(Constants.ErrorTypeID.General, ex.Message, ex.StackTrace)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub
        Public Overrides Sub ApplyInitialPermissions()
            With Fields

                .LocationIDComboBox.ControlPermissions.ApplyPermissionType()
                .LocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .StocktakeTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .StocktakeTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With
        End Sub
        Public Overrides Sub ShowScreen()

            ' The cache items are cleared while events are suppressed.
            WFSV.IsSuppressEvents = True

            SCREENDATA.CacheItem = Nothing
            SCREENDATA.LocationIDComboBox_CACHEITEM = Nothing
            SCREENDATA.StocktakeTypeIDComboBox_CACHEITEM = Nothing

            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False at this point. So Refresh reloads the controls, and
            ' RefreshControls blanks them and applies the spawn location.
            Refresh()

            ' Standard WinForms behaviour: Enter clicks the Save button's control and Esc clicks
            ' the Cancel button's control.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

            DataBinder.SetControlInitialValues()
            Me.IsInitialised = True
        End Sub
        Public Overrides Sub Refresh()
            Try
                ' Not (initialised and clean) means "not initialised, or dirty". For example, an
                ' initialised, clean screen with valid screen data skips the reload and keeps its
                ' current selections.
                If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not (SCREENDATA.IsValid) Then _dataBinder.RefreshControls()
                IsContentShowing = True
                ' Permissions are recomputed after the controls load, so Save reflects the
                ' reloaded state.
                _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ScreenRefresh)
                _businessLogic.RefreshState()

                SelectInitialControl()
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch exSD As Structures.ScreenDataException
                SetAbortAndClose(CType(exSD.ErrorType, Integer), exSD.Message, exSD.ParameterText, exSD.UserErrorMessage)
            Catch ex As System.Exception
                SetAbortAndClose(Constants.ErrorTypeID.General, ex.Message, ex.StackTrace)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen
        End Function
        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub
        Public Overrides Sub SelectInitialControl()
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        'Internal methods'
        Friend Sub SelectNextControl(ByVal currentControl As Windows.Forms.Control, ByVal isForward As Boolean)
            ' Screen is typed Object, so this call is late-bound to the form's SelectNextControl.
            ' Wrap lets F8 on the last tab stop return to the first one.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
        ''' <summary>
        ''' Starting from the form itself selects its first tab stop. This is used when no
        ''' InitialControl is set.
        ''' </summary>
        Friend Sub SelectFirstControl()
            'This will only apply to the parent level controls'
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

    End Class
End Namespace
