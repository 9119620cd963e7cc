' Runs the client details screen, with its Main, Contact and ContactLog tabs. Button clicks,
' shortcut keys, grid events and field edits all come here and act through the shared
' configuration object _cfg, which holds the screen's fields, data binder, refresh routine and
' abort state. Field edits mark the binder dirty and then call the permission refresh for their
' tab. While changes are unsaved, that refresh locks the menus, the other tabs and the other
' windows, and it sets Save and Cancel to match. Editor dialogs for addresses, contacts and
' contact logs open through App.MainForm.OpenDialog, and the screen is refreshed when they come
' back with a change. Many handlers catch exceptions, flag the screen to abort and raise a
' critical error in Finally.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Base
Imports ZALRONOR.Common.Helpers.RENNONOR.DataLayer
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Enums
Imports ZALRONOR.Common.Enums.RENNONOR

Namespace Client.Details
    ''' <summary>
    ''' Holds the event handlers and permission rules for the screen. All of its state lives in the
    ''' configuration object, apart from the two Static dirty trackers kept inside the permission
    ''' refresh methods.
    ''' </summary>
    Public Class BusinessLogic

#Region "Properties"

        ''' <summary>
        ''' The screen's configuration. It is the single way in to the field controls (Fields), the
        ''' data binder (DataBinder), Refresh, the tab filter tally and the abort-and-close state
        ''' that every handler below relies on.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Keeps the configuration object so that every handler can reach the same fields and
        ''' binder.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region "Event Handlers"

        ''' <summary>
        ''' Switching tabs re-runs the full screen refresh, so each tab shows current data and
        ''' permissions when it is selected.
        ''' </summary>
        Friend Sub TabChanged(sender As Object, e As EventArgs)
            _cfg.Refresh()
        End Sub


        ''' <summary>
        ''' Opens the address editor for the current main address. When the dialog is not cancelled,
        ''' the address it returns becomes the client's main address.
        ''' </summary>
        Public Sub MAIN_EDITADDRESSBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim hostResult = App.MainForm.OpenDialog(GetType(Address.Editor.Configuration),
                                        New Address.Editor.SpawnParameters With {.AddressID = _cfg.Fields.MainAddressID})

                ' The result fields are cast before the cancel check, so the editor must always
                ' return Address.Editor.Fields, even when the dialog is cancelled.
                Dim resultFields = DirectCast(hostResult.Fields, Address.Editor.Fields)

                If hostResult.Result <> DialogResult.Cancel Then
                    .MainAddressID = resultFields.AddressID
                    ' The text changed handler is called directly because only MainAddressID is
                    ' set here, and the address text boxes must be filled again from the new ID.
                    _cfg.BusinessLogic.MainAddressID_TextChanged(sender, e)
                    ' The binder is marked dirty before the permission refresh, because that
                    ' refresh reads IsDirty to decide whether to lock the screen and enable Save.
                    _cfg.DataBinder.IsDirty = True
                    _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.NoEventArgs, Nothing)
                End If
            End With
        End Sub

        ''' <summary>
        ''' Opens the contact editor to add a contact for this client. The new contact is saved by
        ''' the editor itself, not through this screen's binder.
        ''' </summary>
        Public Sub CONTACT_ADDCONTACTBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim hostResult = App.MainForm.OpenDialog(GetType(Contact.Editor.Configuration),
                                        New Contact.Editor.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID})

                ' The refresh runs only while the main binder has no unsaved edits. It then runs
                ' when the dialog was not cancelled, or when it reports a row version check. With
                ' pending edits, the screen is left as it is.
                If Not _cfg.DataBinder.IsDirty Then
                    If hostResult.Result <> DialogResult.Cancel OrElse hostResult.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Opens the contact log editor for this client. It follows the same refresh rule as adding
        ''' a contact: it refreshes only when the screen is not dirty and the dialog made a change
        ''' or hit a row version check.
        ''' </summary>
        Public Sub CONTACTLOG_ADDCONTACTLOG_CLIENTBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim hostResult = App.MainForm.OpenDialog(GetType(ContactLog_Client.Editor.Configuration),
                                        New ContactLog_Client.Editor.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID})

                If Not _cfg.DataBinder.IsDirty Then
                    If hostResult.Result <> DialogResult.Cancel OrElse hostResult.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If
                End If
            End With
        End Sub


        ''' <summary>
        ''' Keyboard shortcuts. F7 moves focus back and F8 moves it forward through the controls.
        ''' F12 and F11 only focus the Save or Cancel button of the current tab. Alt+S and Alt+C
        ''' focus the button and also run its click handler. The chain is ElseIf, so one key press
        ''' takes only the first branch that matches.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            With _cfg

                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)


                ElseIf e.KeyCode = Keys.F12 Then
                    If .Fields.Tabs.SelectedTab = "Main" Then
                        _cfg.Fields.MainSaveButton.Select()
                    End If
                    If .Fields.Tabs.SelectedTab = "Contact" Then
                        _cfg.Fields.ContactSaveButton.Select()
                    End If

                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' A save runs only when the button's current permission is Allow and its own
                    ' tab is selected. This is the same check the save handler repeats on entry.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    If .Fields.ContactSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow AndAlso .Fields.Tabs.SelectedTab = "Contact" Then
                        .Fields.ContactSaveButton.Select()
                        .BusinessLogic.ContactSaveButton_Click(Nothing, Nothing)
                    End If

                ElseIf e.KeyCode = Keys.F11 Then
                    If .Fields.Tabs.SelectedTab = "Main" Then
                        _cfg.Fields.MainCancelButton.Select()
                    End If
                    If .Fields.Tabs.SelectedTab = "Contact" Then
                        _cfg.Fields.ContactCancelButton.Select()
                    End If

                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    If .Fields.ContactCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow AndAlso .Fields.Tabs.SelectedTab = "Contact" Then
                        .Fields.ContactCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' Loads the contact grid. The grid is initialised on first use, and its data is refreshed
        ''' when the configuration is not yet initialised, when the grid is dirty, or when the
        ''' cached grid data is no longer valid. A clean grid on an initialised screen with a valid
        ''' cache is left untouched.
        ''' </summary>
        Public Sub RefreshGrids_ContactTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.ContactGrid.IsInitialised Then _cfg.Fields.ContactGrid.Initialise()

            If Not (_cfg.IsInitialised AndAlso _
                Not _cfg.Fields.ContactGrid.IsDirty) _
                    OrElse ContactGrid_DATA.IsValid = False Then
                _cfg.DataBinder.Refresh_ContactGrid()
            End If
        End Sub

        Public Sub RefreshGrids_ContactLogTab(sender As Object, e As EventArgs)
            ' Leaves while filter controls are still being changed, either as a whole screen
            ' filter refresh or with outstanding tally events. This stops the grid from binding to
            ' half-set filters.
            If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub
            If _cfg.TabFilterEventTally.HasEvents Then Exit Sub

            ' When the log filters are not valid, the grid is cleared instead of loaded, so it
            ' never shows rows for a stale filter. Otherwise it uses the same
            ' initialise-and-refresh rule as the contact grid.
            If _cfg.DataBinder.ContactLogTabFilters_IsValid Then
                If Not _cfg.Fields.ContactLogGrid.IsInitialised Then _cfg.Fields.ContactLogGrid.Initialise()

                If Not (_cfg.IsInitialised AndAlso _
                    Not _cfg.Fields.ContactLogGrid.IsDirty) _
                        OrElse ContactLogGrid_DATA.IsValid = False Then
                    _cfg.DataBinder.Refresh_ContactLogGrid()
                End If
            Else
                _cfg.Fields.ContactLogGrid.Clear()
            End If
        End Sub

        ''' <summary>
        ''' Shared handler for contact grid changes. It writes the row's validity into its hidden
        ''' ISVALID column, which ContactGrid_IsValid reads later, and then recomputes the Contact
        ''' tab permissions. A null row skips the validity write, but the permissions are still
        ''' recomputed.
        ''' </summary>
        Public Sub ContactGrid_GridChanged(sender As Object, row As GridRow)
            If row IsNot Nothing Then row.Value(Fields.ContactGrid_Columns.COLUMN_ISVALID) = ContactGrid_RowIsValid(row)
            Contact_RefreshControlPermissions(UserInteractionType.GridInteraction, _cfg.Fields.ContactGrid.Name)
        End Sub

        ''' <summary>
        ''' Runs the common change handling first, then keeps IsKeyContact true on at most one row
        ''' of the grid.
        ''' </summary>
        Public Sub ContactGrid_CellValueChanged(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields

                'Common handler.
                ContactGrid_GridChanged(sender, row)

                ' Only ticking the box acts here; unticking leaves the other rows alone. For
                ' example, with ContactIDs 5, 7 and 9 and 9 already the key contact, ticking 7
                ' sets ISKEYCONTACT to False on 5 and 9, and 7 keeps its tick.
                If column Is Fields.ContactGrid_Columns.IsKeyContact AndAlso CBool(row.Value(column)) Then
                    'Find all rows that aren't the one selected and set them to False.
                    For Each dr As DataRow In .ContactGrid.Data.Rows
                        If dr.Field(Of Integer?)(ZALRONOR.Common.DAL.Silos.Contact.Fields.CONTACTID) <> row.Value(Fields.ContactGrid_Columns.ContactID) Then
                            dr.SetField(ZALRONOR.Common.DAL.Silos.Contact.Fields.ISKEYCONTACT, False)
                        End If
                    Next
                End If

            End With
        End Sub

        ''' <summary>
        ''' Dispatches grid button clicks by button name. Only the edit button is handled; any other
        ''' name does nothing.
        ''' </summary>
        Public Sub ContactGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "CONTACTGRID_EDITCONTACTBUTTON"
                        ' A row without a ContactID cannot be opened in the editor, so the click
                        ' is ignored.
                        If row.Value(Fields.ContactGrid_Columns.ContactID) Is Nothing Then Exit Sub
                        Dim hostResult = App.MainForm.OpenDialog(GetType(Contact.Editor.Configuration),
                                        New Contact.Editor.SpawnParameters() With {.ContactID = row.Value(Fields.ContactGrid_Columns.ContactID)})

                        ' Unlike adding a contact, this refresh does not check whether the screen
                        ' is dirty.
                        If hostResult.Result <> DialogResult.Cancel OrElse hostResult.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If

                End Select

            End With
        End Sub


        ''' <summary>
        ''' Dispatches contact log grid button clicks. The edit button opens the log editor for the
        ''' row's ContactLogID and refreshes when the dialog made a change or reported a row version
        ''' check.
        ''' </summary>
        Public Sub ContactLogGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "CONTACTLOGGRID_EDITCONTACTLOG_CLIENTBUTTON"
                        If row.Value(Fields.ContactLogGrid_Columns.ContactLogID) Is Nothing Then Exit Sub
                        Dim hostResult = App.MainForm.OpenDialog(GetType(ContactLog_Client.Editor.Configuration),
                                        New ContactLog_Client.Editor.SpawnParameters() With {.ContactLogID = row.Value(Fields.ContactLogGrid_Columns.ContactLogID)})

                        If hostResult.Result <> DialogResult.Cancel OrElse hostResult.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If

                End Select

            End With
        End Sub

        ''' <summary>
        ''' Clicking the error button column of a row flagged with an error shows that row's error
        ''' text. If the text is empty, a fixed message is shown instead.
        ''' </summary>
        Friend Sub ContactGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields
                If column.Equals(Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON) _
                    AndAlso CBool(row.Value(Fields.ContactGrid_Columns.COLUMN_ERRORFLAG)) Then
                    If row.Value(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(
                            CStr(row.Value(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT)), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' A double-click acts as the edit button when the button is allowed. It also does so when
        ''' the button is denied but is neither a data action nor modal. With ReadOnly, or with a
        ''' modal or data-action denial, nothing opens.
        ''' </summary>
        Friend Sub ContactGrid_RowDoubleClick(sender As Object, row As GridRow)
            With _cfg.Fields
                If Fields.ContactGrid_Columns.EditContactButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow OrElse (Fields.ContactGrid_Columns.EditContactButton.ControlPermissions.CurrentPermissionType = PermissionType.Deny AndAlso Not Fields.ContactGrid_Columns.EditContactButton.IsDataAction AndAlso Not Fields.ContactGrid_Columns.EditContactButton.ControlPermissions.IsModal) Then ContactGrid_ButtonClick(sender, "CONTACTGRID_EDITCONTACTBUTTON", row)

            End With
        End Sub

        ''' <summary>
        ''' Same double-click rule as the contact grid, applied to the contact log edit button.
        ''' </summary>
        Friend Sub ContactLogGrid_RowDoubleClick(sender As Object, row As GridRow)
            With _cfg.Fields
                If Fields.ContactLogGrid_Columns.EditContactLog_ClientButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow OrElse (Fields.ContactLogGrid_Columns.EditContactLog_ClientButton.ControlPermissions.CurrentPermissionType = PermissionType.Deny AndAlso Not Fields.ContactLogGrid_Columns.EditContactLog_ClientButton.IsDataAction AndAlso Not Fields.ContactLogGrid_Columns.EditContactLog_ClientButton.ControlPermissions.IsModal) Then ContactLogGrid_ButtonClick(sender, "CONTACTLOGGRID_EDITCONTACTLOG_CLIENTBUTTON", row)

            End With
        End Sub

        ''' <summary>
        ''' Reacts to a change in the contact filter on the log tab by dropping the cached grid data
        ''' and rebuilding the grid.
        ''' </summary>
        Public Sub ContactLog_ContactIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'Prevent the binding of data.
                    _cfg.TabFilterEventTally.Increment()
                    'Set grid cache to refresh.
                    ContactLogGrid_DATA.CacheItem = Nothing
                    'Prevent the binding of data.
                    _cfg.TabFilterEventTally.Decrement()
                    'Begin the refresh.
                    _cfg.BusinessLogic.RefreshGrids_ContactLogTab(sender, e)
                End With
            Catch ex As ScreenDataException
                ' Screen data errors keep their own error type and user message. Any other
                ' exception is recorded as an unhandled screen error with its stack trace, and in
                ' both cases Finally raises the critical error once the abort flag is set.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Fills the six read-only address boxes from the address record for MainAddressID. Each
        ''' field is fetched with its own Address.Get call, and when there is no ID every box is set
        ''' to Nothing.
        ''' </summary>
        Public Sub MainAddressID_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If .MainAddressID.HasValue Then .Address1TextBox.Value = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.ADDRESS1, True) Else .Address1TextBox.Value = Nothing

                    If .MainAddressID.HasValue Then .Address2TextBox.Value = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.ADDRESS2, True) Else .Address2TextBox.Value = Nothing

                    If .MainAddressID.HasValue Then .Address3TextBox.Value = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.ADDRESS3, True) Else .Address3TextBox.Value = Nothing

                    If .MainAddressID.HasValue Then .CountyTextBox.Value = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.COUNTY, True) Else .CountyTextBox.Value = Nothing

                    If .MainAddressID.HasValue Then .PostcodeTextBox.Value = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.POSTCODE, True) Else .PostcodeTextBox.Value = Nothing

                    If .MainAddressID.HasValue Then .TownTextBox.Value = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.TOWN, True) Else .TownTextBox.Value = Nothing

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Each editable Main tab field from here on follows the same pattern. Any change marks the
        ''' binder dirty and recomputes Main tab permissions, so the first edit locks the rest of
        ''' the application and enables Save when the form is valid.
        ''' </summary>
        Public Sub AccountManagerUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.NoEventArgs)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same dirty-and-permissions step for the account reference.
        ''' </summary>
        Public Sub AccountRefTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.NoEventArgs)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The client name also feeds Main_IsValid, so this refresh can switch Save between
        ''' ReadOnly and Allow as the name is filled or cleared.
        ''' </summary>
        Public Sub ClientNameTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.NoEventArgs)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub ClientShortNameTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.NoEventArgs)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The client type also feeds Main_IsValid, so a selection change can enable or disable
        ''' Save.
        ''' </summary>
        Public Sub ClientTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.NoEventArgs)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The toggle counts as an edit in the same way as a text change.
        ''' </summary>
        Public Sub IsActiveCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.NoEventArgs)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub MainFaxTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.NoEventArgs)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub MainPhoneTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.NoEventArgs)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.NoEventArgs)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub VATNoTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.NoEventArgs)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Recomputes Main tab permissions from the binder's dirty flag and Main_IsValid. The two
        ''' parameters are accepted but not read in this body.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
            ' A VB Static local in an instance method lives with this object and starts False. It
            ' records the dirty state last applied, so the locking block below runs only when that
            ' state flips.
            Static Main_RefreshControlPermissions_isDirty As Boolean
            Dim add As Boolean = True
            With _cfg.Fields
                Dim isDirty = _cfg.DataBinder.IsDirty
                'This criteria is also included in PreSave().
                Dim isValid = add And Main_IsValid()

                ' Worked example: on the first edit, isDirty is True and the tracker is False. The
                ' main form becomes modal, the menus and the other tabs are Denied, other windows
                ' are limited, and Delete becomes ReadOnly. Later edits skip this block. After a
                ' save or cancel clears IsDirty, the next call flips it back and restores Allow.
                If isDirty <> Main_RefreshControlPermissions_isDirty Then
                    Main_RefreshControlPermissions_isDirty = isDirty
                    App.MainForm.IsModal = isDirty

                    Dim topLevelPermissionType, bottomLevelPermissiontype As RalnoRo.WinForms.Security.PermissionType

                    If isDirty Then
                        topLevelPermissionType = PermissionType.Deny
                        bottomLevelPermissiontype = PermissionType.ReadOnly
                    Else
                        topLevelPermissionType = PermissionType.Allow
                        bottomLevelPermissiontype = PermissionType.Allow
                    End If

                    'Left and Top menu
                    App.MainForm.SetNonActiveWindows(topLevelPermissionType, bottomLevelPermissiontype)
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = topLevelPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = topLevelPermissionType

                    SetScreenTabModalPermissionType("Main", topLevelPermissionType)


                    .DeleteButton.ControlPermissions.ModalPermissionType = bottomLevelPermissiontype

                End If

                ' Save is enabled only when there are unsaved edits and the required fields are
                ' filled. This is checked on every call, not only on transitions.
                If isDirty AndAlso isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                End If

                ' Cancel stays usable for a new client (no ClientID) even without edits, because
                ' for a new client it closes the screen.
                If isDirty OrElse Not .ClientID.HasValue Then
                    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                Else
                    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                End If

            End With
        End Sub

        ''' <summary>
        ''' Contact tab version of the permission refresh. It keeps its own Static tracker, separate
        ''' from the Main one, and also treats pending grid edits as dirty.
        ''' </summary>
        Public Sub Contact_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
            Static Contact_RefreshControlPermissions_isDirty As Boolean
            Dim add As Boolean = True
            With _cfg.Fields
                ' Or evaluates both sides. The tab counts as dirty when either the binder or the
                ' contact grid has unsaved changes.
                Dim isDirty = _cfg.DataBinder.IsDirty Or _cfg.Fields.ContactGrid.IsDirty
                'This criteria is also included in PreSave().
                Dim isValid = add And ContactGrid_IsValid()

                If isDirty <> Contact_RefreshControlPermissions_isDirty Then
                    Contact_RefreshControlPermissions_isDirty = isDirty
                    App.MainForm.IsModal = isDirty

                    Dim topLevelPermissionType, bottomLevelPermissiontype As RalnoRo.WinForms.Security.PermissionType

                    If isDirty Then
                        topLevelPermissionType = PermissionType.Deny
                        bottomLevelPermissiontype = PermissionType.ReadOnly
                    Else
                        topLevelPermissionType = PermissionType.Allow
                        bottomLevelPermissiontype = PermissionType.Allow
                    End If

                    'Left and Top menu
                    App.MainForm.SetNonActiveWindows(topLevelPermissionType, bottomLevelPermissiontype)
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = topLevelPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = topLevelPermissionType

                    SetScreenTabModalPermissionType("Contact", topLevelPermissionType)


                    ' While dirty, Delete and Add Contact become ReadOnly and the grid's edit
                    ' button is Denied, so no dialog can open over unsaved grid edits.
                    .DeleteButton.ControlPermissions.ModalPermissionType = bottomLevelPermissiontype
                    .Contact_AddContactButton.ControlPermissions.ModalPermissionType = bottomLevelPermissiontype

                    Fields.ContactGrid_Columns.EditContactButton.ControlPermissions.ModalPermissionType = topLevelPermissionType

                End If

                If isDirty AndAlso isValid Then
                    .ContactSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                Else
                    .ContactSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                End If

                If isDirty OrElse Not .ClientID.HasValue Then
                    .ContactCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                Else
                    .ContactCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                End If

                ' The grid's permission is reapplied on every call, not only when the dirty state
                ' flips.
                .ContactGrid.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Sets the given modal permission on every screen tab except the one named. This lets the
        ''' active tab stay usable while the others are locked.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As PermissionType)
            With _cfg.Fields

                If excludeScreenTab <> "Main" Then
                    .MainTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "Contact" Then
                    .ContactTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "ContactLog" Then
                    .ContactLogTab.ControlPermissions.ModalPermissionType = permissionType
                End If
            End With
        End Sub

        ''' <summary>
        ''' Required fields on the Main tab: a client name that is not Nothing and a selected client
        ''' type. Both must be present for Save to be enabled.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields

                If .ClientNameTextBox.Value Is Nothing Then Return False
                If Not .ClientTypeIDComboBox.SelectedValue.HasValue Then Return False

                Return True
            End With

        End Function

        ''' <summary>
        ''' Grid validity for the Contact save. A ReadOnly grid or one with no data counts as valid.
        ''' Otherwise it is valid when no row has its ISVALID flag set to False.
        ''' </summary>
        Public Function ContactGrid_IsValid() As Boolean
            With _cfg.Fields
                If .ContactGrid.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly OrElse .ContactGrid.Data Is Nothing Then Return True

                Dim invalidRows = From row In .ContactGrid.Data _
                                  Where Not row.Field(Of Boolean?)(Fields.ContactGrid_Columns.COLUMN_ISVALID.ColumnName) _
                                  Select row

                'All rows are valid but check *something has been entered as this is not included in R_ValidData (which is limited to changed rows from CurrentValues).
                If Not invalidRows.Any AndAlso _
                    .ContactGrid.IsDirty AndAlso _
                    .ContactGrid.IsCurrentRowNew Then

                    Return ContactGrid_RowIsValid(.ContactGrid.CurrentRow(True))

                Else

                    Return Not invalidRows.Any

                End If
            End With

        End Function

        ''' <summary>
        ''' Per-row validation for the contact grid. As written it returns True for every row, so
        ''' each ISVALID flag written by ContactGrid_GridChanged is True.
        ''' </summary>
        Public Function ContactGrid_RowIsValid(row As GridRow) As Boolean

            With _cfg.Fields

                Return True

            End With

        End Function


#Region "State"

        ''' <summary>
        ''' Builds the screen state from ClientID. The first argument, read later as Add, is True
        ''' for a client that has not been saved yet. The second is its opposite.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Dim state As New State(Not .ClientID.HasValue, .ClientID.HasValue)
                Return state

            End With
        End Function

        ''' <summary>
        ''' Centralises the evaluation of control permissions by using class State.
        ''' </summary>
        Public Sub RefreshState()
            Try
                ' Leaves while tab filters are being refreshed, so permissions are not recomputed
                ' from an in-between state.
                If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub

                With _cfg.Fields

                    Dim state = GetState()

                    ' Resetting each permission before the state rules are applied stops a
                    ' ReadOnly set for a new client from carrying over once the client has been
                    ' saved.
                    .MainTab.ControlPermissions.ResetState()
                    .ContactTab.ControlPermissions.ResetState()
                    .ContactLogTab.ControlPermissions.ResetState()

                    If .Tabs.SelectedTab = .ContactTab.Name Then .ContactTab.ControlPermissions.ResetState()

                    If .Tabs.SelectedTab = .ContactTab.Name Then .ContactSaveButton.ControlPermissions.ResetState()

                    If .Tabs.SelectedTab = .ContactLogTab.Name Then .ContactLogTab.ControlPermissions.ResetState()

                    .DeleteButton.ControlPermissions.ResetState()

                    ' A new client has no ID to hang contacts on, so the Contact tab becomes
                    ' ReadOnly. If it is the selected tab, the default tab is selected first.
                    If state.Add Then
                        .ContactTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                        If .Tabs.SelectedTab = .ContactTab.Name Then .Tabs.SelectDefaultTab(False)
                        If .Tabs.SelectedTab = .ContactTab.Name Then .ContactSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    ' The contact log tab gets the same treatment for a new client, and so does
                    ' Delete below, since there is no saved record to delete.
                    If state.Add Then
                        .ContactLogTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                        If .Tabs.SelectedTab = .ContactLogTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If

                    If state.Add Then .DeleteButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    'Apply control permissions.
                    .DeleteButton.ControlPermissions.ApplyPermissionType()

                    .MainTab.ControlPermissions.ApplyPermissionType()
                    .ContactTab.ControlPermissions.ApplyPermissionType()
                    .ContactLogTab.ControlPermissions.ApplyPermissionType()

                    If .Tabs.SelectedTab = .ContactTab.Name Then .ContactTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .ContactTab.Name Then .ContactSaveButton.ControlPermissions.ApplyPermissionType()

                    If .Tabs.SelectedTab = .ContactLogTab.Name Then
                        .ContactLogTab.ControlPermissions.ApplyPermissionType()
                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

        ''' <summary>
        ''' Saves the Main tab. It does nothing unless Save is currently allowed. It then validates
        ''' through Main_PreSave, saves, and refreshes the whole screen when the save reports
        ''' success.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim preSave As Boolean = True
            Dim postSave As Boolean = True
            Dim isPartialSuccess As Boolean = False

            With _cfg.Fields
                If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then Exit Sub

                'Validate.
                If Not _cfg.DataBinder.Main_PreSave Then Exit Sub

                'Save.
                preSave = _cfg.DataBinder.Main_Save()
                'Display a status message.
                If preSave Then isPartialSuccess = True

                'Cleanup.
                If preSave And postSave Then _cfg.Refresh()

            End With
        End Sub

        ''' <summary>
        ''' Saves the pending contact grid edits. A full refresh follows when the save succeeds. On
        ''' a failure only the grid is reloaded, and the summary error message is shown.
        ''' </summary>
        Public Sub ContactSaveButton_Click(sender As Object, e As EventArgs)
            Dim preSave As Boolean = True
            Dim postSave As Boolean = True
            Dim isPartialSuccess As Boolean = False

            With _cfg.Fields
                If Not .ContactSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then Exit Sub

                'Validate.
                If preSave Then

                    'Save steps.
                    If postSave Then postSave = _cfg.DataBinder.ContactGrid_Save()
                    If .ContactGrid.IsPartialSuccess Then isPartialSuccess = True
                    If .ContactGrid.HasError Then
                        ' The message carries the grid's error count. For example, with 2 failed
                        ' rows it begins "2 record(s) could not be saved", and it points the user
                        ' to the red error icons that ContactGrid_RowClick handles.
                        .ContactGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .ContactGrid.ErrorCount)
                    Else
                        .ContactGrid.SaveErrorMessage = Nothing
                    End If

                End If

                'Cleanup.
                If preSave And postSave Then
                    _cfg.Refresh()
                ElseIf preSave Then
                    _cfg.DataBinder.Refresh_ContactGrid()
                    If .ContactGrid.HasError Then
                        MessageBoxHelper.ShowOK(.ContactGrid.SaveErrorMessage, False)
                    End If
                End If


            End With
        End Sub

        ''' <summary>
        ''' Shared by both Cancel buttons. For an unsaved new client, it clears the dirty flag and
        ''' recomputes permissions so the modal lock and the menu locks are released before the
        ''' screen closes. For an existing client, a refresh reloads the saved values.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                If .ClientID Is Nothing Then
                    _cfg.DataBinder.IsDirty = False
                    Main_RefreshControlPermissions(UserInteractionType.UserInteraction, Nothing)
                    App.MainForm.CloseScreen(_cfg)
                Else
                    _cfg.Refresh()
                End If
            End With
        End Sub


        ''' <summary>
        ''' Deletes the client after a Yes/No confirmation. The screen closes only when the binder
        ''' reports a successful delete, and on failure it stays open.
        ''' </summary>
        Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then

                    Dim result As Boolean = False

                    result = _cfg.DataBinder.Delete()
                    If result Then App.MainForm.CloseScreen(_cfg)

                End If
            End With
        End Sub


        ''' <summary>
        ''' On leaving the contact grid, a new current row is removed if ContactGrid_RowIsValid
        ''' rejects it. Existing rows and valid new rows are kept.
        ''' </summary>
        Friend Sub ContactGrid_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                'Force remove an orphaned last blank row - it can trigger the 'This field is required' warning.
                If .ContactGrid.CurrentRow(False) IsNot Nothing Then
                    If .ContactGrid.CurrentRow(False).IsNewRow Then
                        If Not ContactGrid_RowIsValid(.ContactGrid.CurrentRow(True)) Then
                            .ContactGrid.DeleteCurrentRow()
                        End If
                    End If
                End If
            End With
        End Sub
#End Region

#Region "Helper Functions"

        ''' <summary>
        ''' Writes the tab captions. For a saved client, the Contacts and Log captions show counts
        ''' read from the cached screen data, so a CONTACTCOUNT of 3 gives "Contacts (3)". A new
        ''' client gets plain captions without counts.
        ''' </summary>
        Friend Sub ApplyTabCount()
            With _cfg.Fields
                If .ClientID.HasValue Then
                    .Tabs.SetCaption("Contact", "Contacts (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.Client.Fields.CONTACTCOUNT, True) & ")")
                    .Tabs.SetCaption("ContactLog", "Log (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.Client.Fields.CONTACTLOGCOUNT, True) & ")")
                Else
                    .Tabs.SetCaption("Contact", "Contacts")
                    .Tabs.SetCaption("ContactLog", "Log")
                End If
            End With
        End Sub

#End Region

    End Class
End Namespace
