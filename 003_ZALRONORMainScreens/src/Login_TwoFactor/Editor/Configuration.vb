' Holds the state of the two-factor type dialog and drives its life cycle on top of the base
' screen configuration. Initialise stores the spawn parameters, sets the size and titles, and
' creates the Fields, DataBinder, BusinessLogic, Controller and View. ShowScreen then refreshes,
' sets the accept and cancel buttons and marks the screen initialised. Refresh is the shared path
' after loading and after a resetting save: it reloads controls when the screen is uninitialised
' or dirty, runs post-initialise set-up, recomputes permissions and selects the first control. The
' IsInitialised, IsCloseOnSave and IsResetOnSave flags decide which of these steps run.
Imports Ralnoro.WinForms.Base
Imports Ralnoro.WinForms.Controls.CurrencyInput
Imports Ralnoro.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.ComboBoxes
Namespace Login_TwoFactor.Editor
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

    ''' <summary>
    ''' Returns the dialog form; ActiveControl and SelectNextControl are reached through this
    ''' untyped property.
    ''' </summary>
    Friend ReadOnly Property Screen()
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
            Return _fields
        End Get
    End Property

    ''' <summary>
    ''' True only when the focused control's name is exactly "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property


    ''' <summary>
    ''' These defaults make a save close the dialog with OK rather than reset the screen.
    ''' </summary>
    Public Sub New()
        IsInitialised = False
        IsCloseOnSave = True
        IsResetOnSave = False

    End Sub


    Public Overrides Sub Initialise(parameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        SpawnParameters = parameters
        IsInitialised = False
        ClearAbortAndClose()
        DialogWidth = 530
        DialogHeight = 255
        ScreenName = "Login_TwoFactor.Editor"
        ScreenTitle = "Two Factor Authentication"
        Try
            ' The order matters: Controller's constructor reads Fields and BusinessLogic to wire
            ' handlers, so both must exist first. The Is Nothing checks let Initialise run again
            ' without rebuilding anything or wiring handlers twice.
            If _fields Is Nothing Then _fields = New Fields(Me)

            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)

            If _view Is Nothing Then _view = New View(Me)

        Catch ex1 As ZALRONOR.Common.Structures.ScreenDataException
            SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            SetAbortAndClose(, , ex2)
        Finally
            If (IsAbortAndClose) Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .TwoFactorTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .TwoFactorTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()

            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    ''' <summary>
    ''' Refresh runs while IsInitialised is still False, so the first showing loads the controls and
    ''' runs PostInitialise_Action. Setting IsInitialised to True at the end makes later refreshes
    ''' skip both unless the data is dirty.
    ''' </summary>
    Public Overrides Sub ShowScreen()
        WFSV.IsSuppressEvents = True
        WFSV.IsSuppressEvents = False

        Refresh()

        ' With AcceptButton and CancelButton set, Enter presses Continue and Escape presses Cancel
        ' at form level.
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
        Fields.MainSaveButton.Caption = "Continue"
        Fields.MainCancelButton.Caption = "Cancel"

        DataBinder.SetControlInitialValues()
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
        Try
            ' RefreshControls also clears IsDirty, so the permission step below sees a clean
            ' screen after a reload.
            If Not IsInitialised OrElse _dataBinder.IsDirty Then _dataBinder.RefreshControls()

            IsContentShowing = True
            If Not IsInitialised Then
                _businessLogic.PostInitialise_Action()
            End If
            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ModalLoad)
            SelectInitialControl()
            If ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
        Catch ex1 As ZALRONOR.Common.Structures.ScreenDataException
            SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            SetAbortAndClose(, , ex2)
        Finally
            If (IsAbortAndClose) Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Uses InitialControl when one is set. Otherwise it focuses the first tab stop and, if that is
    ''' a text box, resets its selection.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()
        Screen.SelectNextControl(Screen, True, True, True, True)    'focus the 1st control, If the current is a TextBox, highlight the text in it.
        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End Sub

End Class
End Namespace
