' Handles the editor dialog's keyboard shortcuts, Save and Cancel button states, and save and
' cancel flows. Changing the permission type combo marks the data binder dirty and calls
' Main_RefreshControlPermissions, which enables Save only while the screen is dirty and
' Main_IsValid passes. Saving runs the data binder's Main_PreSave and Main_Save, then
' Main_PostSave, and closes, reloads or resets the screen according to the configuration's flags.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Helpers

Namespace DBUserRoleSecurity.Editor
Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    Public Sub KeyDown(e As KeyEventArgs)
        With _cfg
            ' F7 and F8 move focus from the active control in opposite directions, while F12 and
            ' F11 only highlight Save and Cancel; Alt+S and Alt+C act on the button, but only when
            ' its current permission type is Editable.
            If e.KeyCode = Keys.F7 Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
            ElseIf e.KeyCode = Keys.F8 Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
            ElseIf e.KeyCode = Keys.F12 Then
                _cfg.Fields.MainSaveButton.Highlight()
            ElseIf e.Alt And e.KeyCode = Keys.S Then
                If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                    .Fields.MainSaveButton.Select()
                    .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                End If
            ElseIf e.KeyCode = Keys.F11 Then
                _cfg.Fields.MainCancelButton.Highlight()
            ElseIf e.Alt And e.KeyCode = Keys.C Then
                If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                    .Fields.MainCancelButton.Select()
                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If
            End If
        End With
    End Sub


    Public Sub PermissionTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                ' Any change of the selected permission type counts as an edit, which is what lets
                ' Main_RefreshControlPermissions enable Save.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing, Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            ' The check runs in Finally and not only in the Catch blocks, so an abort flag already
            ' set on the configuration also leads to the critical-error handling.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        Dim isValid As Boolean = True
        Dim saveCurrentPermissionType As PermissionType
        Dim cancelCurrentPermissionType As PermissionType

        With _cfg.Fields
            Dim isDirtyState As Boolean = _cfg.DataBinder.IsDirty
            Dim isValidState As Boolean = isValid And Me.Main_IsValid()
            Static lastDirtyState As Boolean

            'Save Button state
            'Edit if screen is Dirty and if other logic returns a IsValid result True.
            If Not isDirtyState = lastDirtyState Then
                lastDirtyState = isDirtyState
                If isDirtyState Then
                    saveCurrentPermissionType = PermissionType.Enabled
                    cancelCurrentPermissionType = PermissionType.Disabled
                Else
                    saveCurrentPermissionType = PermissionType.Editable
                    cancelCurrentPermissionType = PermissionType.Editable
                End If

            End If
            ' isValid is never changed from True, so Save becomes Editable only when the screen is
            ' both dirty and valid; for example, a dirty screen whose combo has no selected value
            ' gets a Disabled Save button.
            If isDirtyState AndAlso isValidState Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            'CancelButton state
            If Not isDirtyState Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable


        End With
    End Sub
    ''' <summary>
    ''' The only validation rule is that the permission type combo has a selected value; an empty
    ''' selection returns False.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            If Not .PermissionTypeIDComboBox.SelectedValue.HasValue Then
                Return False
            End If

        End With
        Return True
    End Function
    Protected Function GetState() As State
        With _cfg.Fields
            ' The two State arguments are always opposites, both derived from whether
            ' UserRoleSecurityID has a value.
            Dim state As New State(Not .UserRoleSecurityID.HasValue, .UserRoleSecurityID.HasValue)
            Return state

        End With
    End Function
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                Dim state As State = GetState()
                .MainSaveButton.ControlPermissions.ResetState()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim saveResult As Boolean = True
        Dim isPostSave As Boolean = True
        Dim dirtyData As Boolean
        With _cfg.Fields
            If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then Exit Sub
            If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub 'PreSave will enable saving a Screen even if the Screen data is Invalid
            saveResult = _cfg.DataBinder.Main_Save()
            If saveResult Then dirtyData = True
            ' isPostSave is never changed from True, so each branch depends on saveResult alone.
            ' If the save succeeds, close-on-save sets DialogResult to OK. Otherwise, unless
            ' reset-on-save is set, the current UserRoleSecurityID goes into SpawnParameters
            ' before the refresh, so the reload targets the saved record.
            If saveResult And isPostSave Then
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.SpawnParameters.UserRoleSecurityID = .UserRoleSecurityID
                    _cfg.Refresh()
                End If
            End If
            ' dirtyData is True exactly when the save succeeded, so the success message appears in
            ' every successful case, including close-on-save.
            If dirtyData Then _cfg.BusinessLogic.Main_PostSave()
            ' Reset-on-save refreshes without carrying the ID forward. With IsResetOnSave True and
            ' IsCloseOnSave False, the earlier branch is skipped, the message shows and then this
            ' block reinitialises the screen. If both flags are True, this refresh still runs
            ' after DialogResult is set to OK.
            If (saveResult And isPostSave) AndAlso _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If
        End With
    End Sub
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End With
    End Sub
    Friend Function Main_PostSave() As Boolean
        With _cfg.Fields
            Dim ret As Boolean = True

            If ret Then
                MessageBoxHelper.ShowOK("Role Permissions have been saved successfully. Please allow up to 2 minutes for the changes to be applied")
            End If
            Return ret

        End With
    End Function
End Class
End Namespace
