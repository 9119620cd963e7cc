' Owns one critical-error dialog and wires its parts together. Initialise builds Fields,
' DataBinder, BusinessLogic, Controller and View in that order, and the order matters because
' Controller reads Fields and BusinessLogic to attach handlers. ShowScreen runs once the form
' exists: it refreshes, sets the accept and cancel buttons, renames Save to 'Send' and only then
' marks the screen initialised. Refresh reloads controls only before initialisation or after an
' edit, then recomputes permissions and focus. Errors in Initialise and Refresh become an abort
' state passed to MainForm.ScreenCriticalError.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels

Namespace CriticalError.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    ''' <summary>
    ''' The screen is the dialog form itself, typed as Object, so the SelectNextControl and
    ''' ActiveControl calls on it are late-bound.
    ''' </summary>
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
    ''' Shadows the base Fields to return the screen-specific type, backed by the base _fields that
    ''' Initialise fills.
    ''' </summary>
    Friend shadows ReadOnly Property Fields As Fields
        Get
            Return _fields
        End Get
    End Property
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    Public Overloads Overrides Sub Initialise(spawnParameters As ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        IsInitialised = False
        ClearAbortAndClose()
        DialogWidth = 470
        DialogHeight = 485
        ScreenTitle = "Critical Error"
        Try
            ' Each part is created only when missing, so a repeated Initialise keeps the existing
            ' controls and does not attach handlers twice.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
        Catch scrnDataEx As ScreenDataException
            SetAbortAndClose(scrnDataEx.ErrorType, scrnDataEx.Message, scrnDataEx.ParameterText, scrnDataEx.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overloads Overrides Sub ApplyInitialPermissions()
        With Fields
            .NotesTextBox.ControlPermissions.ApplyPermissionType()
            .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overloads Overrides Sub ShowScreen()
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

        ' IsInitialised is still False at this point, so this Refresh makes the binder clear the
        ' notes box.
        Refresh()
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
        Fields.MainSaveButton.Caption = "Send"
        DataBinder.SetControlInitialValues()
        IsInitialised = True
    End Sub

    Public Overloads Overrides Sub Refresh()
        Try
            ' Example: right after ShowScreen (initialised, not dirty), a Refresh skips reloading.
            ' After a notes edit, IsDirty is True, so the reload runs and resets IsDirty to False.
            If Not IsInitialised OrElse _dataBinder.IsDirty Then
                _dataBinder.RefreshControls()
            End If
            IsContentShowing = True
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Save)
            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then ' It has a number in the brackets for the Pending Critical Error.
                MainForm.RefreshMenuItems()
            End If
        Catch scrnDataEx As ScreenDataException
            SetAbortAndClose(scrnDataEx.ErrorType, scrnDataEx.Message, scrnDataEx.ParameterText, scrnDataEx.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overloads Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overloads Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
        ' Falls back to the form's first tab stop when no initial control is set.
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
        ' wrap:=True makes F8 on the last tab stop go to the first, and F7 on the first go to the
        ' last.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

End Class
End Namespace
