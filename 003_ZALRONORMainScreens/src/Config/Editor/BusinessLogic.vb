' Drives a configuration editor screen through one Configuration object: keyboard shortcuts,
' text-change events, button permissions, validation, and save or cancel. Every text box change
' marks the data binder dirty and then recalculates permissions, so the save button's modal
' permission is Enabled only while there are unsaved changes and the required fields are filled.
' The Alt shortcuts reach the same save and cancel handlers the buttons use, and only when the
' button's current permission is Enabled. In each event handler, exceptions are recorded on the
' configuration through SetAbortAndClose, and the Finally block reports a critical error to
' MainForm whenever the abort flag is set. After a successful save, the configuration's close and
' reset flags decide whether the dialog returns OK, the same record is reloaded, or the screen is
' reset.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports ZALRONOR.Common.Structures
Imports System.Linq.Expressions
Imports ZALRONOR.Common

Namespace Config.Editor
Public Class BusinessLogic
    'Private controls refer to the Config object within ctrls
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The same Configuration is used by every member; KeyDown calls the click handlers through the
    ''' configuration's BusinessLogic member rather than directly on this instance.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Only one branch can run because KeyCode holds a single key. F7 and F8 move focus from the
    ''' active control and differ only in the Boolean they pass. F12 and F11 only highlight the save
    ''' and cancel buttons, while Alt+S and Alt+C actually run them.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        With _cfg
            If e.KeyCode = Keys.F7 Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

            ElseIf e.KeyCode = Keys.F8 Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

            ElseIf e.KeyCode = Keys.F12 Then
                _cfg.Fields.MainSaveButton.Highlight()

            ElseIf e.Alt And e.KeyCode = Keys.S Then
                ' The shortcut checks the permission before calling the handler, so a disabled
                ' save button cannot be triggered from the keyboard; Select moves focus to the
                ' button first. Passing Nothing is fine because neither click handler reads its
                ' sender or event arguments.
                If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    .Fields.MainSaveButton.Select()
                    .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                End If

            ElseIf e.KeyCode = Keys.F11 Then
                _cfg.Fields.MainCancelButton.Highlight()

            ElseIf e.Alt And e.KeyCode = Keys.C Then
                If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    .Fields.MainCancelButton.Select()
                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If

            End If
        End With

    End Sub

    ''' <summary>
    ''' Each text box handler below follows the same pattern: mark the binder dirty, then recompute
    ''' permissions. For example, after the first keystroke, IsDirty becomes True, and the save
    ''' button is enabled if ConfigID has a value and both the address and contact values are not
    ''' Nothing.
    ''' </summary>
    Public Sub CCEmailAddressTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Unknown, Nothing)
            End With
        Catch ex As ScreenDataException
            ' A ScreenDataException supplies its own error type, parameter text and user message.
            ' Any other exception is recorded as ScreenUnhandledError, with the stack trace as the
            ' parameter text and no user message.
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            ' Finally also runs when nothing was thrown, so the critical-error report fires even
            ' if the abort flag was already set before this handler ran.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try

    End Sub

    Public Sub CompanyAddressDetailsTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Unknown, Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try

    End Sub

    Public Sub CompanyContactDetailsTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Unknown, Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try

    End Sub

    Public Sub CompanyFooterTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Unknown, Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try

    End Sub

    Public Sub DefaultSignatureTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Unknown, Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try

    End Sub

    Public Sub JobFooterTextTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Unknown, Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try

    End Sub

    Public Sub QuoteFooterTextTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Unknown, Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try

    End Sub

    Public Sub TestEmailAddressTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Unknown, Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Because hasPermission stays True, isValid is just the result of Main_IsValid. The method
    ''' works from the binder's dirty flag and the required-field check.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        Dim hasPermission As Boolean = True
        Dim childPermissionType, listPermissionType As PermissionType
        ' A Static local keeps its value between calls on the same instance. It starts as False,
        ' so a first call while the data is clean does not enter the recalculation branch.
        Static lastIsSaveable As Boolean

        With _cfg.Fields
            Dim isSaveable As Boolean = _cfg.DataBinder.IsDirty
            Dim isValid As Boolean = hasPermission And Main_IsValid()

            'Only recalculate the permission types when the saveable state changes
            If Not isSaveable = lastIsSaveable Then
                lastIsSaveable = isSaveable
                If isSaveable Then
                    childPermissionType = PermissionType.Detail
                    listPermissionType = PermissionType.Disabled
                Else
                    childPermissionType = PermissionType.Enabled
                    listPermissionType = PermissionType.Enabled
                End If
            End If

            'Set the save button status. Control will deal with duplicate calls
            If isSaveable AndAlso isValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            'Save has changed, clear the save various
            If Not isSaveable Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If

            'Set the cancel button status. Control will deal with duplicate calls
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

        End With
    End Sub

    ''' <summary>
    ''' Only ConfigID and the address and contact text boxes are required. The other text boxes
    ''' never affect validity, and these two fail only when their Value is Nothing.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        With _cfg.Fields
            'ConfigID may be nothing
            If Not .ConfigID.HasValue Then Return False
            If .CompanyAddressDetailsTextBox.Value Is Nothing Then Return False
            If .CompanyContactDetailsTextBox.Value Is Nothing Then Return False
        End With

        Return True

    End Function

    Protected Function GetState() As State

        With _cfg.Fields

            ' The two flags passed are always opposites, since both come from whether ConfigID has
            ' a value.
            Dim screenState As New State(Not .ConfigID.HasValue, .ConfigID.HasValue)

            Return screenState

        End With

    End Function

    ''' <summary>
    ''' The save button's permission state is cleared and then reapplied, in that order. Errors are
    ''' handled in the same way as in the text-change handlers.
    ''' </summary>
    Public Sub RefreshState()

        Try
            With _cfg.Fields
                Dim screenState As State = GetState()

                .MainSaveButton.ControlPermissions.ResetState()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' The handler stops quietly if the save button is not Enabled or if Main_PreSave returns
    ''' False. Nothing below runs unless Main_Save reports success.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

        Dim isOK As Boolean = True
        Dim isValidated As Boolean = True
        Dim isDirty As Boolean = False

        With _cfg.Fields

            If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then Exit Sub
            If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

            'Use parent save to update the DB
            isOK = _cfg.DataBinder.Main_Save()
            If isOK Then isDirty = True

            'Close the screen (Dialoge will close) or Initialise and update details
            If isOK And isValidated Then
                ' When IsCloseOnSave is not set and IsResetOnSave is not set, the screen is
                ' reloaded in place. When IsCloseOnSave is set, the dialog result becomes OK
                ' instead.
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                Else
                    If Not _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        ' ConfigID is copied into the spawn parameters before Refresh, so the
                        ' re-initialisation loads the record that was just saved. Clearing
                        ' IsInitialised first forces Refresh to initialise the screen again.
                        _cfg.SpawnParameters.ConfigID = .ConfigID
                        _cfg.Refresh()
                    End If
                End If
            End If

            ' This check is separate from the close branch. If both IsCloseOnSave and
            ' IsResetOnSave are True, the dialog result is set to OK and the screen is still reset
            ' and refreshed, without ConfigID being copied.
            If isOK And isValidated Then
                If _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Nothing is saved here and there is no check for unsaved changes. Setting DialogResult to
    ''' Cancel is the whole action, whatever the dirty state.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)

        With _cfg.Fields
            'Just close 
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End With

    End Sub


End Class
End Namespace
