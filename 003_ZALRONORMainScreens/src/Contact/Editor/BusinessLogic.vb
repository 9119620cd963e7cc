' Event and command logic for a contact editor dialog. It reacts to field edits, function-key and
' Alt shortcuts, and the Edit Address, Save, Cancel and Delete buttons. All state is reached
' through one Configuration object: Fields holds the control values, DataBinder tracks dirtiness
' and runs pre-save, save and delete, and DialogForm receives the dialog result. Every
' editable-field handler except AddressID_TextChanged sets the dirty flag and then calls
' Main_RefreshControlPermissions. That method derives the Save, Cancel and Delete permissions from
' the dirty flag and from whether a ContactID exists, and Save only acts once its permission is
' Enabled. Most handlers send failures to SetAbortAndClose and then report a critical screen error
' to the main form.
Imports RalnoRo.WinForms.Constants

Namespace Contact.Editor
''' <summary>
''' Holds no state of its own beyond the configuration reference and the static dirty snapshot
''' inside Main_RefreshControlPermissions, so each screen instance needs its own BusinessLogic built
''' with that screen's Configuration.
''' </summary>
Public Class BusinessLogic

#Region " Initialisation Code "

    ''' <summary>
    ''' Shared with the rest of the screen; every read or write of field values, binder state,
    ''' dialog result and spawn parameters in this class goes through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region " Main Control Events "

#Region " Change State Methods "

    ''' <summary>
    ''' Lets the user pick or edit the linked address in a nested dialog, then copies the chosen
    ''' AddressID back into this contact's fields.
    ''' </summary>
    Public Sub MAIN_EDITADDRESSBUTTON_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            ' The current AddressID goes in as a spawn parameter, so the address editor opens on
            ' the address already linked to the contact.
            Dim oScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(ZALRONOR.Main.Screens.Address.Editor.Configuration),
                        New ZALRONOR.Main.Screens.Address.Editor.SpawnParameters() With {.AddressID = _cfg.Fields.AddressID})

            ' The cast runs before the result is checked, so the returned Fields must be of the
            ' address editor's Fields type even when the dialog was cancelled.
            Dim addressFields = CType(oScreenResult.Fields, ZALRONOR.Main.Screens.Address.Editor.Fields)

            ' Any result other than Cancel is taken as acceptance; on Cancel the contact keeps its
            ' old AddressID and stays as clean or dirty as it was.
            If oScreenResult.Result <> DialogResult.Cancel Then
                .AddressID = addressFields.AddressID
                ' Called directly so ShortAddressTextBox is reloaded from the new AddressID
                ' straight away.
                _cfg.BusinessLogic.AddressID_TextChanged(sender, e)

                ' The address change counts as an edit, so Save becomes available once the refresh
                ' below runs.
                _cfg.DataBinder.IsDirty = True
                _cfg.BusinessLogic.Main_RefreshControlPermissions()

            End If

        End With

    End Sub

#End Region

#Region " Miscellaneous Form Events "

    ' This method is called by the form's KeyDown event.
    Public Sub KeyDown(e As KeyEventArgs)
        With _cfg

            ' The ElseIf chain handles at most one shortcut per key press. F12 and F11 only
            ' highlight their buttons; the Alt+S and Alt+C branches are the ones that save or
            ' cancel.
            If e.KeyCode = Keys.F7 Then
                ' Go to the next control.
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

            ElseIf e.KeyCode = Keys.F8 Then
                ' Go to the previous control.
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

            ElseIf e.KeyCode = Keys.F12 Then
                ' Save button is pressed.
                _cfg.Fields.MainSaveButton.Highlight()

            ElseIf e.Alt And e.KeyCode = Keys.S Then
                ' Saves only when the button's current permission is Enabled, the same test
                ' MainSaveButton_Click makes. Selecting the button first moves focus off the
                ' control being edited, so WinForms validation on that control runs before the
                ' save.
                If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                    .Fields.MainSaveButton.Select()
                    .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                End If

            ElseIf e.KeyCode = Keys.F11 Then
                ' Cancel button is pressed.
                _cfg.Fields.MainCancelButton.Highlight()


            ElseIf e.Alt And e.KeyCode = Keys.C Then
                ' Alt+C mirrors Alt+S. It reads CurrentPermissionType rather than the modal
                ' setting, selects the button so the edited control loses focus, then calls
                ' CancelButton_Click, which sets the dialog result to Cancel.
                If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                    .Fields.MainCancelButton.Select()
                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If

            End If
        End With
    End Sub

#End Region

#Region  " Field Change Events " 

    Public Sub AddressID_TextChanged(sender As Object, e As EventArgs)
        Try

            With _cfg.Fields

                ' AddressID is nullable; a contact without an address leaves it empty.
                If .AddressID.HasValue Then
                    ' Looks up the address record and shows its SHORTADDRESS value as a read-only
                    ' summary beside the address button.
                    .ShortAddressTextBox.Value = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Address.Get(.AddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.SHORTADDRESS, True)
                Else
                    ' Clears the summary so no stale text from a previous address remains.
                    .ShortAddressTextBox.Value = Nothing
                End If


                ' ##VB.Code{Set Curtains:All}
                ' ##VB.Code{Raise Changes:All}
            End With

        Catch ex As Common.Structures.ScreenDataException
            ' ScreenDataException already carries its own error type, parameter text and
            ' user-facing message, so these are passed through unchanged.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            ' Any other failure is recorded as an unhandled screen error, with the stack trace in
            ' place of parameter text and no user message.
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            ' The flag is read from the shared configuration, so it also reflects an abort
            ' recorded earlier on the screen, not only one raised in this handler.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same shape as the other field handlers below: any edit marks the screen dirty and recomputes
    ''' button permissions, so Save becomes Enabled after the first change.
    ''' </summary>
    Public Sub DepartmentTextBox_TextChanged(sender As Object, e As EventArgs)
        Try

            With _cfg.Fields

                ' Must come before the refresh, because Main_RefreshControlPermissions reads
                ' DataBinder.IsDirty to decide whether Save is enabled.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub
    Public Sub EmailAddressTextBox_TextChanged(sender As Object, e As EventArgs)
        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub
    Public Sub FaxNoTextBox_TextChanged(sender As Object, e As EventArgs)
        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub
    Public Sub FirstNameTextBox_TextChanged(sender As Object, e As EventArgs)
        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub
    Public Sub HomePhoneTextBox_TextChanged(sender As Object, e As EventArgs)
        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Checkbox toggles count as edits in the same way as text changes; toggling a box back to its
    ''' original state still leaves the screen dirty.
    ''' </summary>
    Public Sub IsActiveCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub
    Public Sub IsKeyContactCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub
    Public Sub IsPurchaseOrderContactCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub
    Public Sub LastNameTextBox_TextChanged(sender As Object, e As EventArgs)
        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub
    Public Sub MobilePhoneTextBox_TextChanged(sender As Object, e As EventArgs)
        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub
    Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)
        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub
    Public Sub OfficePhoneTextBox_TextChanged(sender As Object, e As EventArgs)
        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub
    Public Sub PositionTextBox_TextChanged(sender As Object, e As EventArgs)
        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Picking a different title marks the screen dirty, even if the same value is chosen again and
    ''' the event still fires.
    ''' </summary>
    Public Sub TitleIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub

#End Region

#Region " Common Methods "
    ' This method determines how permissions are applied to each control on
    ' the screen.
    Public Sub Main_RefreshControlPermissions(Optional userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.ControlPreparation, Optional gridName As String = Nothing)

        ' Works from two inputs only: the binder's dirty flag and whether ContactID has a value.
        ' The grid and interaction-type arguments do not affect the result.
        With _cfg.Fields

            Dim newIsDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim isChangeInStateRequired As Boolean = True

            ' A static local in an instance method keeps one value per BusinessLogic instance
            ' across calls, starting at False, so it holds the dirty state seen on the previous
            ' refresh.
            Static isDirty As Boolean

            Dim saveScreenPermission As RalnoRo.WinForms.Security.PermissionType
            Dim cancelScreenPermission As RalnoRo.WinForms.Security.PermissionType

            ' Screen state has changed.
            If newIsDirty <> isDirty Then
                ' Records the new state so the next call only counts a real clean-to-dirty or
                ' dirty-to-clean change.
                isDirty = newIsDirty

                If newIsDirty Then
                    saveScreenPermission = RalnoRo.WinForms.Security.PermissionType.Modify
                    cancelScreenPermission = RalnoRo.WinForms.Security.PermissionType.Disabled
                Else
                    saveScreenPermission = RalnoRo.WinForms.Security.PermissionType.ViewOnly
                    cancelScreenPermission = RalnoRo.WinForms.Security.PermissionType.ViewOnly
                End If

            End If

            ' Apply wholesale to entire screen.
            ' Never set a control higher than the wholesale setting.
            If newIsDirty AndAlso isChangeInStateRequired Then
                ' Example: on a clean screen the user types into FirstNameTextBox, IsDirty becomes
                ' True, and Save's modal permission becomes Enabled. MainSaveButton_Click and the
                ' Alt+S shortcut will then go ahead with the save.
                .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If

            If Not newIsDirty Then
                ' A clean screen gets the button's default caption; a dirty one shows "&Cancel",
                ' matching the Alt+C shortcut handled in KeyDown.
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If

            ' Cancel stays available in both states, so the user can always leave the dialog.
            .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

            ' Delete needs an existing record. A new contact without a ContactID cannot be
            ' deleted, even after edits.
            If .ContactID.HasValue Then
                .MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If
        End With

    End Sub

    ''' <summary>
    ''' The first flag is True for a new contact with no ContactID, and the second is True for an
    ''' existing one, so exactly one of them is set.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Not .ContactID.HasValue, .ContactID.HasValue)
        End With

    End Function

    ''' <summary>
    ''' Resets and reapplies permissions for Save and Delete only. Cancel's permission and caption
    ''' are left as Main_RefreshControlPermissions last set them.
    ''' </summary>
    Public Sub RefreshState()
        Try

            With _cfg.Fields

                ' do not update the state here, just the labels
                Dim newState As State = GetState()

                ' reset permissions
                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()

                ' Applied after both resets, so each button takes its permission from a cleared
                ' state rather than layering onto the previous one.
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With

            ' ##VB.Code{Permissions:All}


        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub

#End Region

#Region " Button Command Methods "

    ''' <summary>
    ''' Runs pre-save, save and post-save in order; each step runs only if the one before it
    ''' succeeded. It can be reached with sender and e both Nothing from the Alt+S shortcut.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

        Dim executeSaveStep As Boolean = True
        Dim executePostSaveStep As Boolean = True

        Dim saveSuccessful As Boolean = False

        With _cfg.Fields
            ' Main_RefreshControlPermissions sets Save's modal permission to Enabled only for a
            ' dirty screen. Alt+S calls this with Nothing for sender and e.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then

                ' Call the non-click command business logic, if possible.
                ' It will update the businessobject BEFORE the save.
                If _cfg.DataBinder.Main_PreSave Then

                    ' Do the save.
                    If executeSaveStep Then
                        ' The binder's return value alone decides whether the post-save steps run;
                        ' a failed save leaves the screen open and still dirty.
                        saveSuccessful = _cfg.DataBinder.Main_Save
                        If saveSuccessful Then
                            saveSuccessful = True
                        End If
                    End If

                    ' If it works:
                    If saveSuccessful And executePostSaveStep Then
                        ' Three outcomes: close the dialog with OK, leave the reset to the block
                        ' below, or reload the same contact in place.
                        If _cfg.IsCloseOnSave Then
                            ' Close screen if required.
                            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK

                        ElseIf _cfg.IsResetOnSave Then
                            ' No operation required here.
                        Else
                            'requery screen
                            _cfg.IsInitialised = False

                            ' do not transfer your Fields
                            ' into the DataBinder...
                            ' You need to set your spawn parameters to the new identifier

                            ' setup spawn params
                            _cfg.SpawnParameters.ContactID = .ContactID

                            ' The spawn parameters now carry the saved ContactID, so the requery
                            ' reloads the record just written, including one that was new before
                            ' this save.
                            _cfg.Refresh()
                        End If
                    End If

                    ' Process reset on save.
                    If saveSuccessful And executePostSaveStep Then
                        ' Tested separately from the block above and looks only at IsResetOnSave,
                        ' so the reset requery happens here even though the previous block took no
                        ' action for this case.
                        If _cfg.IsResetOnSave Then
                            ' Requery screen.
                            _cfg.IsInitialised = False

                            _cfg.Refresh()
                        End If
                    End If

                End If

            End If
        End With

    End Sub
    ''' <summary>
    ''' Sets the dialog result without checking the dirty flag or asking the user, so unsaved edits
    ''' are dropped.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields

            _cfg.DialogForm.DialogResult = DialogResult.Cancel

        End With
    End Sub

    ''' <summary>
    ''' Asks for confirmation first; answering No leaves the record and the screen unchanged.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields

            If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = Windows.Forms.DialogResult.Yes Then

                Dim deleteSuccessful As Boolean = False

                ' The binder performs the delete; the dialog only closes when it reports success.
                deleteSuccessful = _cfg.DataBinder.Delete()

                If deleteSuccessful Then
                    ' OK rather than Cancel, so the caller can tell a completed delete apart from
                    ' the user backing out.
                    _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK

                End If

            End If

        End With
    End Sub

#End Region

#Region "  Selectable Popup Methods & Event Handlers "

#End Region

#End Region

End Class
End Namespace
