Imports RalnoRo.WinForms.Base
Imports System.Windows.Forms
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Helpers
Imports System.Linq
Imports ZALRONOR.Common.DAL.Framework
Imports System.IO
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Events
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Gridview.Interfaces


Namespace ContactLog_Client.Editor
    ''' <summary>
    ''' This class contains business logic extended class handlers for the screen. Any changes in this file will not be over written by framework updates.
    ''' </summary>
    Partial Public Class BusinessLogic

        ''' <param name="userInteractionType">Indicates how the method was called.</param>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            ' A Static local keeps its value between calls on this instance and holds the dirty
            ' state seen on the previous refresh.
            Static Main_ModeState As Boolean

            Dim validate As Boolean = True

            With _cfg.Fields

                Dim modalPermissionTypeSaveButton As PermissionType
                Dim modalPermissionTypeCancelButton As PermissionType
                Dim dirty As Boolean = _cfg.DataBinder.IsDirty
                ' validate is always True here, so isValid is just the result of Main_IsValid.
                Dim isValid As Boolean = validate And Main_IsValid()

                'STATE
                'determine if the screen mode has changed
                If Not dirty = Main_ModeState Then
                    Main_ModeState = dirty

                    'set the new permission modes. From >> To; else
                    If dirty Then
                        modalPermissionTypeSaveButton = PermissionType.Deny
                        modalPermissionTypeCancelButton = PermissionType.ReadOnly
                    Else
                        modalPermissionTypeSaveButton = PermissionType.Allow
                        modalPermissionTypeCancelButton = PermissionType.Allow
                    End If

                End If

                'MODAL PERMISSIONS
                'save
                If (dirty AndAlso isValid) Then
                    ' Save is enabled only when there are unsaved changes and every required field
                    ' is filled. Otherwise it is shown read only.
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                End If

                'cancel
                If (Not dirty) Then
                    .MainCancelButton.ResetCaption()
                Else
                    ' The ampersand makes C the mnemonic, matching the Alt+C shortcut in KeyDown.
                    ' When there are no changes, the button gets its default caption back.
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Cancel stays allowed in both states, so the dialog can always be closed.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Allow

                'delete
                If .ContactLogID.HasValue Then
                    ' Delete needs a saved record. A new entry with no ContactLogID has nothing to
                    ' delete.
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                End If

            End With
        End Sub

        ''' <summary>
        ''' Indicates that all the manditory fields on the screen have been entered before committing the save.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            ' The required fields are added by, added date and time, notes and subject, and a
            ' Nothing value counts as missing. Follow-up, priority, contact and completion fields
            ' are optional.
            With _cfg.Fields

                If Not .AddedByUIDComboBox.SelectedValue.HasValue Then Return False
                If Not .AddedDateTimeDateTimePicker.Value.HasValue Then Return False
                If (.NotesTextBox.Value Is Nothing) Then Return False
                If (.SubjectTextBox.Value Is Nothing) Then Return False

            End With

            Return True
        End Function


        ''' <summary>
        ''' This method will return a fresh buz logic state object for this screen based on the current state of the screen. You can put additional logic in this method to further drill down on the state perameters. For example you could add a property Dim SomeCheck as boolean = _cfg.Fields.SomeTextBox.Value = "foo" and then access this property from everywhere else that you check state.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                ' The first argument is the add flag, true when there is no ContactLogID, and is
                ' read as scrState.Add below. The second is true for an existing record.
                Dim scrState As New State(Not .ContactLogID.HasValue, .ContactLogID.HasValue)

                Return scrState
            End With
        End Function

        ''' <summary>
        ''' This method is automatically called on the initial screen load and also from the _cfg.Refresh method.
        ''' </summary>
        Public Sub RefreshState()

            Try
                With _cfg.Fields

                    'get the computed fresh state
                    Dim scrState As State = GetState()

                    'reset control permissions
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    ' Permissions are reset before the state rules are applied, so a Deny set
                    ' while adding does not stay in force once the record has an ID and the screen
                    ' is refreshed.
                    .CompletedByUIDComboBox.ControlPermissions.ResetState()
                    .CompletedDateTimeDateTimePicker.ControlPermissions.ResetState()


                    'add mode
                    'deny completed by
                    If scrState.Add Then .CompletedByUIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny

                    'deny completed date
                    If scrState.Add Then .CompletedDateTimeDateTimePicker.ControlPermissions.StatePermissionType = PermissionType.Deny

                    'apply screen element security based on permissions you have set programmatically but within the scope above
                    .CompletedByUIDComboBox.ControlPermissions.ApplyPermissionType()
                    ' ApplyPermissionType must run after the state permissions are set, or the
                    ' controls keep their earlier state.
                    .CompletedDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()

                    ' Save and delete get no state rule here. They are only reset and reapplied.
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' This method handles the click event of the save button on the main toolbar on the main Client screen edit window. This method is auto wired in ~\Framework\Screens\Screen.Designer.vb.
        ''' </summary>
        ''' <param name="sender">The object that fired this event.</param>
        ''' <param name="e">The Event arguments passed in by the event.</param>
        Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)
            ' reset is always True, so both follow-up blocks depend only on whether the save
            ' succeeded.
            Dim validate As Boolean = True
            Dim reset As Boolean = True
            Dim saveSuccessful As Boolean = False

            With _cfg.Fields

                'permission validation
                If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow Then Return

                'run screen data validation.
                If Not _cfg.DataBinder.Main_PreSave() Then Return

                'save
                validate = _cfg.DataBinder.Main_Save()
                If validate Then saveSuccessful = True

                'determine how to handle the form once saved.
                If validate And reset Then
                    ' Close on save takes priority. Otherwise, unless reset on save is set, the
                    ' screen reloads the same record using its current ContactLogID.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.SpawnParameters.ContactLogID = .ContactLogID
                        _cfg.Refresh()
                    End If
                End If
                ' This block is checked apart from the one above, so when both close on save and
                ' reset on save are set, the dialog result is set and the screen is still
                ' refreshed.
                If validate And reset Then
                    If _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' This method handles the click event of the Cancel button on the main toolbar on the main Client screen edit window. This method is auto wired in ~\Framework\Screens\Screen.Designer.vb. 
        ''' </summary>
        ''' <param name="sender">Object that fired this event.</param>
        ''' <param name="e">Event arguments passed in by the event.</param>
        Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                ' This closes with Cancel at once. No confirmation is asked here, even when there
                ' are unsaved changes.
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
            End With
        End Sub

        ''' <summary>
        ''' This method handles the click event of the Delete button on the main toolbar on the main Client screen edit window. This method is auto wired in ~\Framework\Screens\Screen.Designer.vb. 
        ''' </summary>
        ''' <param name="sender">Object that fired this event.</param>
        ''' <param name="e">Event arguments passed in by the event.</param>
        Public Sub DeleteButton_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                ' Nothing is deleted unless the user answers Yes.
                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = Windows.Forms.DialogResult.Yes Then
                    Dim success As Boolean = False

                    success = _cfg.DataBinder.Delete()

                    ' If the delete fails, the dialog stays open.
                    If success Then _cfg.DialogForm.DialogResult = DialogResult.OK
                End If
            End With
        End Sub



        ''' <summary>
        ''' Only empty fields are filled, so values the user already chose are kept.
        ''' </summary>
        Public Sub ActionDateDatePicker_ValueChanged_Action()

            With _cfg.Fields

                'default action by 'ME' (logged in user)
                If Not .ActionByUIDComboBox.SelectedValue.HasValue Then
                    .ActionByUIDComboBox.SelectedValue = WFSV.CurrentUser.UserID
                End If

                'default priority to "Normal"
                If Not .ActionPriorityIDComboBox.SelectedValue.HasValue Then
                    .ActionPriorityIDComboBox.SelectedValue = 3
                End If

            End With
        End Sub

        ''' <summary>
        ''' Completing overwrites any earlier completed date and user with the system time from RENNONOR
        ''' and the logged-in user.
        ''' </summary>
        Public Sub Main_CompleteContactLogButton_Action(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields

                'set completed date to now
                .CompletedDateTimeDateTimePicker.Value = RENNONOR.SysDateTime

                '(possibly default to Me)
                .CompletedByUIDComboBox.SelectedValue = WFSV.CurrentUser.UserID

            End With
        End Sub

    End Class

End Namespace
