' Handles user input for the login dialog: key shortcuts, text and instance-selection changes, and
' the OK and Cancel buttons, all through the shared Configuration held in _cfg. Each change
' handler marks the DataBinder dirty and recomputes button permissions from Main_IsValid, so OK is
' enabled only when the screen is dirty and both user name and password hold a value.
' PostInitialise_Action fills the instance combo from the loaded app instances and wires Enter in
' both text boxes to the save handler. The save handler then either sets the dialog result to OK
' or re-initialises the screen through Configuration.Refresh. Errors inside handlers become an
' abort-and-close state that the Finally blocks report to the main form.
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Settings

Namespace Login_Instance.Editor

    Public Class BusinessLogic

#Region " Private Fields "
        ''' <summary>
        ''' Shared screen state; every member reads controls, flags and sibling objects through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
#End Region

#Region " Constructors "
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub
#End Region

        ' **** Actions

#Region " KeyDown "
        ''' <summary>
        ''' Branches are tested in order, so a plain function key wins over modifiers: Alt+F7 moves
        ''' focus back just like F7, while Alt+F5 matches none of these keys and falls through to
        ''' KeyDownHandler_Action.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            With _cfg
                If e.KeyCode = Keys.F7 Then
                    ' F7 moves focus to the previous tab-stop control and F8 to the next, wrapping
                    ' at either end (see Configuration.SelectNextControl).
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    ' F12 and F11 only highlight the OK and Cancel buttons; Alt+S and Alt+C
                    ' actually run them.
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' The shortcut applies the same permission check as the button, so while OK is
                    ' not Enabled (for example before a password is entered) Alt+S does nothing;
                    ' sender and e are passed as Nothing because neither handler reads them.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    ' Main_RefreshControlPermissions sets the Cancel button's modal permission to
                    ' Enabled on every refresh.
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                Else

                    ' Any other key goes to the screen-specific shortcuts, such as Alt+F5.
                    KeyDownHandler_Action(e)
                End If

            End With
        End Sub
#End Region

        ' **** Events


#Region " PasswordNameTextBox TextChanged "

        ''' <summary>
        ''' Any edit of the password counts as a change: the screen is marked dirty and the
        ''' OK/Cancel state is recomputed, so OK becomes Enabled once both text boxes have a
        ''' non-Nothing value.
        ''' </summary>
        Public Sub PasswordNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Undefined)

                End With

            Catch aEx As Structures.ScreenDataException
                ' A ScreenDataException carries its own error type and user message; any other
                ' exception is recorded as an unhandled screen error with its stack trace.
                _cfg.SetAbortAndClose(aEx.ErrorType, aEx.Message, aEx.ParameterText, aEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' Checked in Finally so a critical error is reported whether the abort flag was
                ' set by this handler or was already set before it ran.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

#End Region


#Region " UserNameTextBox TextChanged "

        ''' <summary>
        ''' Mirrors the password handler for the user name box.
        ''' </summary>
        Public Sub UserNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Undefined)
                End With
            Catch aEx As Structures.ScreenDataException
                _cfg.SetAbortAndClose(aEx.ErrorType, aEx.Message, aEx.ParameterText, aEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region " AppInstanceComboBox SelectedValueChanged "

        ''' <summary>
        ''' Permissions are refreshed before the server and database are copied from the new row;
        ''' Main_IsValid does not look at those values, so this order does not change the OK state.
        ''' </summary>
        Public Sub AppInstanceComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Undefined)

                    _cfg.BusinessLogic.AppInstanceComboBox_SelectedValueChanged_Action()


                End With

            Catch aEx As Structures.ScreenDataException
                _cfg.SetAbortAndClose(aEx.ErrorType, aEx.Message, aEx.ParameterText, aEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
#End Region
        ' **** Main functions

#Region " Main_RefreshControlPermissions "

        ''' <summary>
        ''' Dirty value seen by the previous refresh; it starts False, so the first comparison only
        ''' matches once the screen becomes dirty.
        ''' </summary>
        Private _lastIsDirty As Boolean

        ''' <summary>
        ''' Example: user name typed, password still Nothing, so isDirty is True and isValid False;
        ''' OK gets Caption and Cancel shows "&amp;Cancel". Once both have values OK becomes
        ''' Enabled. After RefreshControls clears IsDirty, OK falls back to Caption and Cancel's
        ''' caption is reset.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isValid = True And Main_IsValid()
                Dim saveButtonPermissionType As RalnoRo.WinForms.Security.PermissionType
                Dim cancelButtonCaption As RalnoRo.WinForms.Security.PermissionType
                If isDirty <> _lastIsDirty Then
                    _lastIsDirty = isDirty

                    If isDirty Then
                        saveButtonPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                        cancelButtonCaption = RalnoRo.WinForms.Security.PermissionType.Caption
                    Else
                        saveButtonPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                        cancelButtonCaption = RalnoRo.WinForms.Security.PermissionType.Enabled
                    End If
                End If

                If isDirty = True AndAlso isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Caption
                End If

                ' While the screen is clean, the Cancel button shows its default caption until the
                ' first edit.
                If isDirty = False Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If


                ' Cancel stays Enabled in both states, so the user can leave the dialog whether or
                ' not anything changed.
                .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

            End With



        End Sub

#End Region


#Region " Main_IsValid "
        ''' <summary>
        ''' Treats a text box as filled when its Value is not Nothing; either box being Nothing
        ''' makes the screen invalid.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            With _cfg.Fields
                If .PasswordNameTextBox.Value Is Nothing Then Return False
                If .UserNameTextBox.Value Is Nothing Then Return False

                Return True
            End With
        End Function
#End Region

#Region " MainSaveButton Click "

        ''' <summary>
        ''' Runs for the OK button, Alt+S and Enter in either text box, and does nothing unless OK
        ''' is currently Enabled. With the defaults (IsCloseOnSave True, IsResetOnSave False) it
        ''' only sets the dialog result to OK. With both flags False it re-initialises the screen
        ''' through Refresh instead. With IsResetOnSave True the second block re-initialises it,
        ''' even after the result was set.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim isValid = True
            Dim isSaveAllowedOnCloseOnly As Boolean = True
            Dim isAllowed As Boolean = False
            With _cfg.Fields

                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> RalnoRo.WinForms.Security.PermissionType.Enabled Then
                    Return
                End If

                isValid = True

                isAllowed = True

                If isValid And isSaveAllowedOnCloseOnly Then
                    If _cfg.IsCloseOnSave = True Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    ElseIf _cfg.IsResetOnSave = False Then
                        ' Clearing IsInitialised makes Refresh wipe and refill the controls and
                        ' run PostInitialise_Action again.
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If

                End If

                If isValid And isSaveAllowedOnCloseOnly Then
                    If _cfg.IsResetOnSave = True Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If

                End If


            End With
        End Sub
#End Region

#Region " CancelButton Click "

        ''' <summary>
        ''' Only sets the dialog result; IsFullLogin keeps the value RefreshControls gave it.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
            End With
        End Sub
#End Region

        ' **** Returns

#Region " AppInstanceComboBox SelectedValueChanged Extension "

        ''' <summary>
        ''' Copies the DATABASE and SERVER columns of the selected row into Fields; with no
        ''' selection, the previous server and database stay as they were.
        ''' </summary>
        Public Sub AppInstanceComboBox_SelectedValueChanged_Action()
            With _cfg.Fields
                If .AppInstanceComboBox.SelectedValue.HasValue Then
                    .DatabaseName = .AppInstanceComboBox.SelectedDataRow.Field(Of String)("DATABASE")
                    .ServerName = .AppInstanceComboBox.SelectedDataRow.Field(Of String)("SERVER")
                End If

            End With
        End Sub
#End Region

#Region " PostInitialise "
        ''' <summary>
        ''' Called from Refresh only while IsInitialised is False, after RefreshControls has filled
        ''' the controls.
        ''' </summary>
        Friend Sub PostInitialise_Action()
            _cfg.HasManualFocus = True
            With _cfg.Fields


                ' Focus goes to the user name when it is empty, otherwise straight to the
                ' password, e.g. when a user name came in through the spawn parameters.
                If String.IsNullOrEmpty(CType(.UserNameTextBox.Value, String)) Then
                    .UserNameTextBox.Select()
                Else
                    .PasswordNameTextBox.Select()
                End If

                .VersionTextBox.Value = Helpers.VersionHelper.GetVersionNumberAsString()


                .AppInstanceComboBox.IsAutoComplete = False
                Dim table As New DataTable()
                table.Columns.Add(New DataColumn("INSTANCEID", GetType(Integer)))
                table.Columns.Add(New DataColumn("INSTANCENAME", GetType(String)))
                table.Columns.Add(New DataColumn("SERVER", GetType(String)))
                table.Columns.Add(New DataColumn("DATABASE", GetType(String)))
                table.Columns.Add(New DataColumn("SECURITYWEBSERVICEURL", GetType(String)))

                ' Each row's INSTANCEID is the instance's position in MAINFORMSV.AppInstances,
                ' found with IndexOf, so the first instance gets 0, the id the default selection
                ' below uses.
                For Each ai As Models.AppInstance In MAINFORMSV.AppInstances
                    Dim r As DataRow = table.NewRow
                    r("INSTANCEID") = MAINFORMSV.AppInstances.IndexOf(ai)
                    r("INSTANCENAME") = ai.AppInstanceName
                    r("SERVER") = ai.Server
                    r("DATABASE") = ai.Database
                    r("SECURITYWEBSERVICEURL") = ai.SecurityWebServiceURL


                    table.Rows.Add(r)
                Next


                .AppInstanceComboBox.Initialize(table, "INSTANCEID", "INSTANCENAME")

                ' Restores the last used instance if one was saved, otherwise selects INSTANCEID
                ' 0, the first instance. This runs after RefreshControls, so it replaces the
                ' selection taken from the spawn parameters.
                If WFSV.PersistentSettings.LastAppInstance.HasValue Then
                    .AppInstanceComboBox.SelectedValue = WFSV.PersistentSettings.LastAppInstance
                Else
                    .AppInstanceComboBox.SelectedValue = 0
                End If


                ' Removing before adding keeps exactly one Enter handler per box when this runs
                ' again after a save re-initialises the screen; otherwise each earlier run would
                ' add another call to the save handler.
                RemoveHandler .UserNameTextBox.EnterKeyPressed, AddressOf _cfg.BusinessLogic.MainSaveButton_Click
                RemoveHandler .PasswordNameTextBox.EnterKeyPressed, AddressOf _cfg.BusinessLogic.MainSaveButton_Click
                AddHandler .UserNameTextBox.EnterKeyPressed, AddressOf _cfg.BusinessLogic.MainSaveButton_Click
                AddHandler .PasswordNameTextBox.EnterKeyPressed, AddressOf _cfg.BusinessLogic.MainSaveButton_Click

            End With
        End Sub
#End Region

#Region " KeyDownHandler_Action "
        ''' <summary>
        ''' Alt+F5 sets IsFullLogin together with the Cancel dialog result; the flag is what tells
        ''' this apart from a plain Cancel.
        ''' </summary>
        Friend Sub KeyDownHandler_Action(ByVal e As KeyEventArgs)
            With _cfg.Fields
                If e.Alt AndAlso e.KeyCode = Keys.F5 Then
                    .IsFullLogin = True
                    _cfg.DialogForm.DialogResult = DialogResult.Cancel
                End If
            End With
        End Sub
#End Region


    End Class

End Namespace
