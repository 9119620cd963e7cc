' Routes the UI events of the contact log editor to its screen configuration, which every handler
' reaches through the `_cfg` field set by the constructor. Each field-change handler sets the data
' binder's dirty flag and then calls Main_RefreshControlPermissions, which allows Save only while
' the data is dirty and Main_IsValid passes. A client change reloads the contact list for that
' client and looks up the client name. Every handler catches its own exceptions, records them with
' SetAbortAndClose, and raises ScreenCriticalError in Finally once the abort flag is set.
Imports RalnoRo.WinForms.Base
Imports System.Windows.Forms
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Silos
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
    ''' This class contains that base business logic handlers for the screen. This file will not be overwritten when you resync your framework project with the database so typically you should put all of your code in this file.
    ''' </summary>
    Partial Public Class BusinessLogic
        ''' <summary>
        ''' Screen configuration shared by every handler in both parts of this class; it supplies
        ''' Fields, DataBinder, Screen and the abort state, and is fixed once the constructor runs.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Sub Main_CompleteContactLogButton_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields

                ' Completion lives in the action method, so the button and any other caller stamp
                ' the same values: the RENNONOR system time and the logged-in user, replacing any
                ' earlier completion.
                _cfg.BusinessLogic.Main_CompleteContactLogButton_Action(sender, e)

            End With
        End Sub

        ''' <summary>
        ''' Keyboard shortcuts for the screen. The If/ElseIf chain stops at the first match, so one
        ''' key press triggers at most one action.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            With _cfg

                If e.KeyCode = Keys.F7 Then
                    ' F7 moves focus backwards from the active control, and F8 moves it forwards.
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    ' F12 and F11 only highlight the Save and Cancel buttons; they do not run
                    ' them.
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt = True And e.KeyCode = Keys.S Then
                    ' Alt+S saves only when Save is currently Allow. For a saved record that has
                    ' not been edited, Save is ReadOnly, so the key does nothing.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
                        .Fields.MainSaveButton.Select()
                        ' The handlers shown never read sender or e, so Nothing is passed for
                        ' both.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt = True And e.KeyCode = Keys.C Then
                    ' Alt+C follows the same permission check before it closes the dialog with
                    ' Cancel.
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If

            End With
        End Sub


        Public Sub ClientID_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields

                    ' The selected contact is cleared first because it belonged to the previous
                    ' client, or to no client at all.
                    .ContactIDComboBox.SelectedValue = Nothing
                    If .ClientID.HasValue Then
                        .ContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allow
                        ' Loads the contact list for the new client. The third argument is True
                        ' only when there is no ContactLogID, which GetState treats as add mode.
                        ' The result is kept in SCREENDATA.
                        SCREENDATA.ContactIDComboBox_CACHEITEM = RENNONOR.DataLayer.Contact_SimpleList.Get(.ClientID, Nothing, .ContactLogID Is Nothing, Nothing)
                        ' A failed load throws here and is handled by the ScreenDataException
                        ' catch below, which aborts the screen.
                        If Not SCREENDATA.ContactIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ContactIDComboBox_CACHEITEM, False)
                        ' Event suppression is switched on while the combo box is refilled with
                        ' CONTACTID values and CONTACTSHORTNAME text, and switched off again
                        ' afterwards.
                        WFSV.IsSuppressEvents = True
                        .ContactIDComboBox.Initialize(SCREENDATA.ContactIDComboBox_CACHEITEM.Data, Contact_SimpleList.Fields.CONTACTID, Contact_SimpleList.Fields.CONTACTSHORTNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        ' With no client there is nothing to choose from, so the contact combo box
                        ' is denied by dependency.
                        .ContactIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Deny
                    End If
                    If .ClientID.HasValue Then
                        ' The client name is read with a separate Client lookup and is cleared
                        ' when ClientID has no value.
                        .ClientNameTextBox.Value = RENNONOR.DataLayer.Client.Get(.ClientID).GetSingleValue(Of System.String)(ZALRONOR.Common.DAL.Silos.Client.Fields.CLIENTNAME, True)
                    Else
                        .ClientNameTextBox.Value = Nothing
                    End If
                End With

            Catch ex As ScreenDataException
                ' A ScreenDataException carries its own error type, parameter text and user
                ' message into the abort.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                ' Any other exception is recorded as ScreenUnhandledError, with its stack trace as
                ' the parameter text.
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally
                ' This runs whenever the abort flag is set, whether or not this call set it.
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Each field handler below follows the same pattern. Example: after editing Notes on a
        ''' saved record whose Subject is empty, the dirty flag is True but Main_IsValid is False,
        ''' so Save stays ReadOnly.
        ''' </summary>
        Public Sub ActionByUIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields

                    'mark data as dirty
                    _cfg.DataBinder.IsDirty = True

                    'refresh control permissions
                    Main_RefreshControlPermissions(UserInteractionType.GridCellValueChanged)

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
        ''' This handler only marks the record dirty. The default action user and priority are
        ''' filled in by the Validated handler at the end of this class.
        ''' </summary>
        Public Sub ActionDateDatePicker_ValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields

                    'mark data as dirty
                    _cfg.DataBinder.IsDirty = True

                    'refresh control permissions
                    Main_RefreshControlPermissions(UserInteractionType.GridCellValueChanged)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        Public Sub ActionPriorityIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields

                    'mark data as dirty
                    _cfg.DataBinder.IsDirty = True

                    'refresh control permissions
                    Main_RefreshControlPermissions(UserInteractionType.GridCellValueChanged)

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
        ''' Added by, Added date, Notes and Subject are the four values Main_IsValid requires before
        ''' Save is allowed.
        ''' </summary>
        Public Sub AddedByUIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields

                    'mark data as dirty
                    _cfg.DataBinder.IsDirty = True

                    'refresh control permissions
                    Main_RefreshControlPermissions(UserInteractionType.GridCellValueChanged)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        Public Sub AddedDateTimeDateTimePicker_ValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields

                    'mark data as dirty
                    _cfg.DataBinder.IsDirty = True

                    'refresh control permissions
                    Main_RefreshControlPermissions(UserInteractionType.GridCellValueChanged)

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
        ''' RefreshState denies the two completed fields in add mode, so their handlers fire only
        ''' for an existing record.
        ''' </summary>
        Public Sub CompletedByUIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields

                    'mark data as dirty
                    _cfg.DataBinder.IsDirty = True

                    'refresh control permissions
                    Main_RefreshControlPermissions(UserInteractionType.GridCellValueChanged)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        Public Sub CompletedDateTimeDateTimePicker_ValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields

                    'mark data as dirty
                    _cfg.DataBinder.IsDirty = True

                    'refresh control permissions
                    Main_RefreshControlPermissions(UserInteractionType.GridCellValueChanged)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        Public Sub NotesTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields

                    'mark data as dirty
                    _cfg.DataBinder.IsDirty = True

                    'refresh control permissions
                    Main_RefreshControlPermissions(UserInteractionType.GridCellValueChanged)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        Public Sub SubjectTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields

                    'mark data as dirty
                    _cfg.DataBinder.IsDirty = True

                    'refresh control permissions
                    Main_RefreshControlPermissions(UserInteractionType.GridCellValueChanged)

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
        ''' This also fires when ClientID_TextChanged clears the selection, so changing the client
        ''' marks the data dirty as well.
        ''' </summary>
        Public Sub ContactIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields

                    'mark data as dirty
                    _cfg.DataBinder.IsDirty = True

                    'refresh control permissions
                    Main_RefreshControlPermissions(UserInteractionType.GridCellValueChanged)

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
        ''' Runs when focus leaves the action date picker. It fills in defaults only when the text
        ''' really changed, so simply tabbing through the field changes nothing.
        ''' </summary>
        Public Sub ActionDateDatePicker_Validated(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields

                    If .ActionDateDatePicker.HasTextChanged Then

                        'handle the value changed event
                        _cfg.BusinessLogic.ActionDateDatePicker_ValueChanged_Action()

                        'reset the prev val property since we are starting on a new value
                        .ActionDateDatePicker.ResetPrevText()

                    End If
                End With

            Catch ex As ScreenDataException
                ' Error handling here matches the other handlers: the abort is recorded, and the
                ' Finally block raises the critical error.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

    End Class

End Namespace
