' Backs an editor dialog for a remote-server record, with every piece of shared state reached
' through the Configuration passed in. Key presses go through KeyDown, which maps function keys
' and Alt shortcuts to control navigation, button highlighting, save and cancel. Each field-change
' handler marks the data binder dirty and then calls Main_RefreshControlPermissions, which enables
' Save only for dirty, valid data. RefreshState locks two fields once a record ID exists, and
' MainSaveButton_Click runs pre-save and save, then closes, reloads or resets the dialog according
' to the configuration flags.
Namespace RemoteServer.Editor
    Public Class BusinessLogic
        ' -------------------------------------------------------------------------------------------
        Private ReadOnly _cfg As Configuration
        ' -- dirty state seen by the last permission refresh.
        Private LastDirtyState As Boolean
        ''' <summary>
        ''' The configuration is the only link to fields, binder, dialog and spawn parameters, so
        ''' every member below dereferences it.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            Me._cfg = config
        End Sub
        ' -------------------------------------------------------------------------------------------
        
#Region " FlatEvents Handlers "
        ''' <summary>
        ''' Only one branch runs per key event, tested in the order shown, so F7, F8, F12 and F11
        ''' are checked before the Alt shortcuts.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            With _cfg
                If (e.KeyCode = Windows.Forms.Keys.F7) Then
                    ' F7 and F8 both start from the screen's active control and differ only in the
                    ' Boolean flag passed, False here and True for F8.
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf (e.KeyCode = Windows.Forms.Keys.F8) Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Windows.Forms.Keys.F12 Then
                    ' F12 only highlights the Save button, and the actual save is left to Alt+S or
                    ' a click.
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.S Then
                    ' Checking the current permission first keeps the shortcut from firing while
                    ' Save is disabled. MainSaveButton_Click repeats the same test.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite Then
                        .Fields.MainSaveButton.Select()
                        ' The click handler is called directly with Nothing for sender and args,
                        ' which is fine because neither handler reads them.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Windows.Forms.Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.C Then
                    ' Alt+C mirrors Alt+S and requires ReadWrite on the Cancel button, which
                    ' Main_RefreshControlPermissions always grants through its modal permission.
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With
        End Sub
        ''' <summary>
        ''' Every change handler below follows this same pattern: mark dirty, recompute button
        ''' permissions, and route failures to the abort path.
        ''' </summary>
        Public Sub AdminNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' The dirty flag must be set before the refresh, because the refresh reads
                    ' IsDirty to decide whether Save is enabled and what the Cancel caption shows.
                    _cfg.DataBinder.IsDirty = True
                    ' Mouse is passed whatever the real input was, and the grid name is left as
                    ' Nothing.
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Mouse, Nothing)
                End With
            Catch ex As Common.Structures.ScreenDataException
                ' A ScreenDataException already carries its own error type, parameter text and
                ' user message, and these are forwarded unchanged.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception is recorded as ScreenUnhandledError, with the stack trace
                ' passed in the parameter-text slot and no user message.
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                ' The test reads the shared configuration flag rather than this call's outcome, so
                ' an abort flag that is already set also triggers the critical-error report here.
                If _cfg.IsAbortAndClose Then
                    ' The handler's name is passed so the main form's critical-error report can
                    ' identify which handler was running.
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\RemoteServer\RemoteServer.Editor\BusinessLogic.vb", "AdminNameTextBox_TextChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same flow as the admin-name handler. Any text edit, even one undone later, leaves the
        ''' binder dirty until something else clears it.
        ''' </summary>
        Public Sub DisplayNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Mouse, Nothing)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\RemoteServer\RemoteServer.Editor\BusinessLogic.vb", "DisplayNameTextBox_TextChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The email signature is not among the fields Main_IsValid checks, so an edit here can
        ''' enable Save but never blocks it.
        ''' </summary>
        Public Sub EmailSignatureTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Mouse, Nothing)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\RemoteServer\RemoteServer.Editor\BusinessLogic.vb", "EmailSignatureTextBox_TextChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Fires on the checkbox toggle rather than on a text change, but otherwise marks dirty and
        ''' refreshes exactly like the text handlers.
        ''' </summary>
        Public Sub IsSecureCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Mouse, Nothing)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\RemoteServer\RemoteServer.Editor\BusinessLogic.vb", "IsSecureCheckBox_ToggleStateChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The login password is optional for validity, so changing it only affects the dirty
        ''' state.
        ''' </summary>
        Public Sub LoginPasswordTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Mouse, Nothing)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\RemoteServer\RemoteServer.Editor\BusinessLogic.vb", "LoginPasswordTextBox_TextChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The port field is required by Main_IsValid, so while its Value is Nothing this refresh
        ''' leaves Save disabled.
        ''' </summary>
        Public Sub PortTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Mouse, Nothing)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\RemoteServer\RemoteServer.Editor\BusinessLogic.vb", "PortTextBox_TextChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Root-folder edits mark the record dirty but play no part in the validity check.
        ''' </summary>
        Public Sub RootFolderTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Mouse, Nothing)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\RemoteServer\RemoteServer.Editor\BusinessLogic.vb", "RootFolderTextBox_TextChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The server name is a required field, so its Value being Nothing keeps Save disabled.
        ''' </summary>
        Public Sub ServerNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Mouse, Nothing)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\RemoteServer\RemoteServer.Editor\BusinessLogic.vb", "ServerNameTextBox_TextChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Reacts to a change of selected value, and Main_IsValid requires SelectedValue to have a
        ''' value.
        ''' </summary>
        Public Sub ServerTypeIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Mouse, Nothing)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\RemoteServer\RemoteServer.Editor\BusinessLogic.vb", "ServerTypeIDComboBox_SelectedValueChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The UNC folder is optional for validity and only toggles the dirty state.
        ''' </summary>
        Public Sub UNCFolderTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Mouse, Nothing)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\RemoteServer\RemoteServer.Editor\BusinessLogic.vb", "UNCFolderTextBox_TextChanged")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The user name is required, the last of the five fields Main_IsValid checks.
        ''' </summary>
        Public Sub UserNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Mouse, Nothing)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\RemoteServer\RemoteServer.Editor\BusinessLogic.vb", "UserNameTextBox_TextChanged")
                End If
            End Try
        End Sub
#End Region
#Region " Main Refresh Control Permissions "
        ''' <summary>
        ''' Derives button permissions from two inputs, the binder's dirty flag and Main_IsValid,
        ''' and writes them as modal permissions on the Save and Cancel buttons.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            ' Because testMode is True, valid reduces to the result of Main_IsValid.
            Dim testMode As Boolean = True
            Dim newPermission As RalnoRo.WinForms.Security.PermissionType
            Dim transitionPermission As RalnoRo.WinForms.Security.PermissionType

            With _cfg.Fields
                Dim dirty As Boolean = _cfg.DataBinder.IsDirty
                ' VB's And does not short-circuit, so Main_IsValid is evaluated on every refresh
                ' whatever testMode holds.
                Dim valid As Boolean = testMode And Main_IsValid()
                ' Acts only when the dirty state has changed since the last refresh. For example,
                ' on the first keystroke dirty goes True while LastDirtyState is False, so the
                ' state is stored and ReadOnly and Disabled are chosen. A second keystroke finds
                ' True equal to True and skips the block.
                If Not (dirty = LastDirtyState) Then
                    ' -- switching over permissions
                    LastDirtyState = dirty
                    If dirty Then
                        newPermission = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                        transitionPermission = RalnoRo.WinForms.Security.PermissionType.Disabled
                    Else
                        ' Going back to clean selects ReadWrite for both the new and the
                        ' transition permission.
                        newPermission = RalnoRo.WinForms.Security.PermissionType.ReadWrite
                        transitionPermission = RalnoRo.WinForms.Security.PermissionType.ReadWrite
                    End If
                End If
                ' Save is ReadWrite only when the data is both dirty and valid. For example, if
                ' the user types into the port box while the admin name is Nothing, dirty is True
                ' but valid is False, so Save is Disabled.
                .MainSaveButton.ControlPermissions.ModalPermissionType = If((dirty AndAlso valid), RalnoRo.WinForms.Security.PermissionType.ReadWrite, RalnoRo.WinForms.Security.PermissionType.Disabled)
                ' With no pending changes the Cancel button's default caption is restored. With
                ' pending changes the caption is set explicitly.
                If (Not dirty) Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Cancel stays usable in every state, so the dialog can always be dismissed.
                .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite

            End With
        End Sub

        ''' <summary>
        ''' Returns False at the first required field without a value. The five checked fields are
        ''' admin name, port, server name, server type and user name.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                ' Only Nothing counts as missing here, so whatever Value returns for a blank box
                ' decides whether this check passes.
                If .AdminNameTextBox.Value Is Nothing Then
                    Return False
                End If
                If .PortTextBox.Value Is Nothing Then
                    Return False
                End If
                If .ServerNameTextBox.Value Is Nothing Then
                    Return False
                End If
                ' The combo's SelectedValue is nullable, so HasValue stands in for the Is Nothing
                ' test used on the text boxes.
                If Not .ServerTypeIDComboBox.SelectedValue.HasValue Then
                    Return False
                End If
                If .UserNameTextBox.Value Is Nothing Then
                    Return False
                End If
                Return True
            End With
        End Function
#End Region
        ''' <summary>
        ''' A missing RemoteServerID means a new record and a present one means an existing record,
        ''' so the two flags passed to State are always opposites.
        ''' </summary>
        Protected Function GetState() As State
            With Me._cfg.Fields
                Dim isIns As Boolean = Not .RemoteServerID.HasValue
                Dim is_Upd As Boolean = .RemoteServerID.HasValue
                Return New State(isIns, is_Upd)
            End With
        End Function

        ''' <summary>
        ''' Recomputes state permissions from whether a record ID exists. RefreshState reads the
        ''' Edit flag of the State object.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With Me._cfg.Fields
                    Dim currentState As State = Me.GetState()
                    ' The three controls are reset before any assignment, so moving from an
                    ' existing record back to a new one drops the earlier ReadOnly lock.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .AdminNameTextBox.ControlPermissions.ResetState()
                    .ServerTypeIDComboBox.ControlPermissions.ResetState()
                    If (currentState.Edit) Then
                        ' For an existing record the admin name can no longer be edited.
                        .AdminNameTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                    End If
                    If (currentState.Edit) Then
                        ' For an existing record the server type is locked in the same way.
                        .ServerTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                    End If
                    ' Permissions take effect only when applied, which is why applying comes after
                    ' every reset and assignment. The Save button is reset and reapplied without a
                    ' state permission of its own.
                    .AdminNameTextBox.ControlPermissions.ApplyPermissionType()
                    .ServerTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\RemoteServer\RemoteServer.Editor\BusinessLogic.vb", "RefreshState")
                End If
            End Try
        End Sub

        ' --------------------------------------------------------------------------------------------
        Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' The initial True is replaced by the result of Main_Save before any test reads it.
            Dim isSaved As Boolean = True
            ' mustClose is always True, so both post-save blocks below depend only on isSaved.
            Dim mustClose As Boolean = True
            Dim actionTaken As Boolean = False
            With _cfg.Fields
                ' This guard also covers the Alt+S path and any direct call, so a disabled Save
                ' button never saves.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> RalnoRo.WinForms.Security.PermissionType.ReadWrite Then Exit Sub
                ' When pre-save returns False the method stops before saving, and no dialog result
                ' or refresh happens.
                If _cfg.DataBinder.Main_PreSave() = False Then Exit Sub
                isSaved = _cfg.DataBinder.Main_Save()
                If isSaved Then actionTaken = True
                If isSaved And mustClose Then
                    ' There are three outcomes after a successful save. CloseOnSave sets the OK
                    ' result, which closes a modal WinForms dialog. Otherwise, without
                    ' ResetOnSave, the screen reloads the same record. With ResetOnSave, the
                    ' second block below runs.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then
                        ' IsInitialised is cleared before Refresh, and RemoteServerID is copied
                        ' into the spawn parameters, so the reload opens the record that was just
                        ' saved.
                        _cfg.IsInitialised = False
                        _cfg.SpawnParameters.RemoteServerID = .RemoteServerID
                        _cfg.Refresh()
                    End If
                End If
                If isSaved And mustClose Then
                    ' This block is independent of the one above, so if both CloseOnSave and
                    ' ResetOnSave are set, the dialog result is set and the refresh still runs.
                    If _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        ' Unlike the reload path, this refresh is not given the record ID through
                        ' the spawn parameters.
                        _cfg.Refresh()
                    End If
                End If
            End With
        End Sub
        ''' <summary>
        ''' Sets the Cancel result whether or not there are unsaved changes. No discard confirmation
        ''' happens in this method.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
            End With
        End Sub

    End Class

End Namespace
