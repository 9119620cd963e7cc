' Handles the user's actions on the critical-error dialog: keyboard shortcuts, edits to the notes
' box, and the Save and Cancel buttons. Every member works through the shared Configuration,
' reading controls from its Fields and closing the dialog by setting DialogForm.DialogResult.
' Editing the notes marks the DataBinder dirty and recomputes button state. A failure in that path
' becomes an abort through SetAbortAndClose and is then reported by MainForm.ScreenCriticalError.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers

Namespace CriticalError.Editor
Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration, giving access to Fields, DataBinder, the dialog form and the
    ''' abort state.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' F7 and F8 move focus backward and forward through tab stops, and F12 and F11 highlight Save
    ''' and Cancel. Alt+S and Alt+C run the matching click handler, but only when that button's
    ''' current permission is ReadWrite. Because of the ElseIf chain, only the first matching key is
    ''' handled.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
        With _cfg
            If e.KeyCode = System.Windows.Forms.Keys.F7 Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
            ElseIf e.KeyCode = System.Windows.Forms.Keys.F8 Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
            ElseIf e.KeyCode = System.Windows.Forms.Keys.F12 Then
                _cfg.Fields.MainSaveButton.Highlight()
            ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.S Then
                If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadWrite Then
                    .Fields.MainSaveButton.Select()
                    .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                End If
            ElseIf e.KeyCode = System.Windows.Forms.Keys.F11 Then
                _cfg.Fields.MainCancelButton.Highlight()
            ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then
                If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadWrite Then
                    .Fields.MainCancelButton.Select()
                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Marks the binder dirty, so the next Refresh reloads the controls, then recomputes button
    ''' state as an Edit interaction. Exceptions are caught here and sent down the critical-error
    ''' path instead of escaping to the form.
    ''' </summary>
    Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.Edit)

            End With
        Catch scrnDataEx As ScreenDataException
            _cfg.SetAbortAndClose(scrnDataEx.ErrorType, scrnDataEx.Message, scrnDataEx.ParameterText, scrnDataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Both flags are True on every call, so Save's modal permission becomes ReadWrite. Cancel's
    ''' caption becomes '&amp;Cancel', replacing the '&amp;Close' set in Fields.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = nothing)

        With _cfg.Fields
            Static isPrevEnabled As Boolean
            Dim isEnable As Boolean = True ' Screen Enabled
            Dim isDataExists As Boolean = True ' Data Exists
            If isEnable <> isPrevEnabled Then
                isPrevEnabled = isEnable
                Dim DesignPermission, CurrentPermission As Security.PermissionType
                If isEnable Then
                    DesignPermission = Security.PermissionType.Unavailable
                    CurrentPermission = Security.PermissionType.ReadOnly
                Else
                    DesignPermission = Security.PermissionType.ReadWrite
                    CurrentPermission = Security.PermissionType.ReadWrite
                End If

            End If

            If (isEnable AndAlso isDataExists) Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadWrite
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
            End If

            If Not isEnable Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadWrite

        End With
    End Sub

    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim isValid As Boolean = True
        Dim IsEnabled As Boolean = True
        Dim isUpdated As Boolean = False

        With _cfg.Fields
            ' Repeats the guard in KeyDown, so a mouse click is also ignored unless Save is
            ' ReadWrite.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.ReadWrite Then Return

            isValid = True

            isUpdated = True
            ' With the defaults (IsCloseOnSave True, IsResetOnSave False), this sets DialogResult
            ' to OK, which closes the modal dialog. With both flags False it refreshes here. With
            ' IsResetOnSave True, the next block refreshes.
            If isValid And IsEnabled Then 'All updates are performed if enabled
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
            If isValid And IsEnabled AndAlso _cfg.IsResetOnSave Then ' Only used when controls are enabled.
                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If
        End With
    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' Closes the dialog with Cancel, leaving IsDirty and the notes untouched.
            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End With
    End Sub

End Class
End Namespace
