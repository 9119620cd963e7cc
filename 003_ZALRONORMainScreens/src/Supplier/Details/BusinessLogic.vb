' Drives the supplier detail screen's behaviour across its Main, Contact and ContactLog tabs,
' working entirely through the shared Configuration for fields, data binder and refreshes. Edits
' on the Main tab mark the data binder dirty and call Main_RefreshControlPermissions. On the
' change from clean to dirty, that method locks the rest of the main form and enables Save and
' Cancel, and on the change back it unlocks them again. Contact grid edits follow the same path
' through Contact_RefreshControlPermissions. Saves, cancels, deletes and the editor dialogs opened
' through App.MainForm.OpenDialog end by reloading the screen with _cfg.Refresh or closing it.
' Several handlers catch any exception, record it with SetAbortAndClose, and in Finally hand the
' screen to MainForm.ScreenCriticalError once the abort flag is set.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Controls.Grids
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Constants
Imports ZALRONOR.Common.Structures

Namespace Supplier.Details

    ''' <summary>
    ''' Keeps no data of its own apart from the configuration reference and two flags that remember
    ''' the last dirty state. Every field, binder and refresh call goes through _cfg, so the same
    ''' BusinessLogic instance is also reached back through _cfg.BusinessLogic.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Set once in the constructor and dereferenced without a null check by every handler, so
        ''' the Configuration passed in must not be Nothing.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The Configuration is expected to own this instance, since handlers call back into it as
        ''' _cfg.BusinessLogic.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Sub TabChanged(sender As Object, e As EventArgs)

            ' Switching tab rebuilds the whole screen through the configuration rather than
            ' reloading only the newly selected tab's grid.
            _cfg.Refresh()

        End Sub

#Region "Button click methods"

        'Main 
        Public Sub MAIN_EDITADDRESSBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

            ' Inside this block a leading dot refers to _cfg.Fields, so .MainAddressID is the
            ' screen's own address ID.
            With _cfg.Fields

                'Open dialog to add/edit Address
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Address.Editor.Configuration), New Address.Editor.SpawnParameters() With {.AddressID = _cfg.Fields.MainAddressID})
                ' The editor's Fields are read before the cancel check but are only used when the
                ' dialog was not cancelled.
                Dim f As Address.Editor.Fields = result.Fields

                'If the user hasn't cancelled, refresh the page
                If Not result.Result = DialogResult.Cancel Then
                    ' Store the new ID before re-reading the address, because
                    ' MainAddressID_TextChanged looks up the address parts by this field.
                    .MainAddressID = f.AddressID
                    'Refresh page to display Address fields
                    _cfg.BusinessLogic.MainAddressID_TextChanged(sender, e)
                    ' The dirty flag must be set before the permission refresh.
                    ' Main_RefreshControlPermissions reads it to decide whether Save is enabled
                    ' and whether the rest of the form gets locked.
                    _cfg.DataBinder.IsDirty = True
                    ' Passing Other as the interaction type matches what the ordinary field-change
                    ' handlers pass.
                    _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Other)
                End If

            End With

        End Sub

        'Contact 
        Public Sub CONTACT_ADDCONTACTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

            ' A contact is added as its own record through the editor dialog, so the contact grid
            ' itself is not edited here.
            With _cfg.Fields

                ' Only SupplierID is passed, which opens the contact editor for a new contact
                ' belonging to this supplier.
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Contact.Editor.Configuration), New Contact.Editor.SpawnParameters() With {.SupplierID = _cfg.Fields.SupplierID})

                ' The screen is only reloaded when the data binder has no unsaved Main-tab edits,
                ' so pending changes on the screen are not swept away by the refresh.
                If Not _cfg.DataBinder.IsDirty Then
                    'Hacky way to refresh screen permission types if user has cancelled screens whilst having some ReadOnly rights
                    'This is where there was a problem:
                    'Huge amount of logic which seemed to be unnecessary was trying to keep two related modal screens in sync. The whole
                    'process can be simplified if we just assume both modal screens can be "inserts" or "updates" and get exactly the
                    'same current state permissions so in that respect, they are mirror screens (thereby removing all the silly logic
                    'which doesn't work). We can get the exact same current state permissions on both screens if we just open the parent
                    'screen in this simple accepted way. The parent screen will have already been refreshed when its grid refreshes so
                    'there's no need to be terribly clever.

                    If (result.Result <> DialogResult.Cancel) OrElse result.HasRowVersionValidation Then
                        ' Reload when the dialog was accepted, and also when it reports row
                        ' version validation, even if that dialog ended in Cancel.
                        _cfg.Refresh()
                    End If
                End If
            End With

        End Sub

        ''' <summary>
        ''' Follows the same pattern as the contact add button, but opens the supplier contact-log
        ''' editor.
        ''' </summary>
        Public Sub CONTACTLOG_ADDCONTACTLOG_SUPPLIERBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                ' Only SupplierID is supplied, so the editor starts a new log entry for this
                ' supplier.
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(ContactLog_Supplier.Editor.Configuration), New ContactLog_Supplier.Editor.SpawnParameters() With {.SupplierID = _cfg.Fields.SupplierID})

                If Not _cfg.DataBinder.IsDirty Then
                    'Hacky way to refresh screen permission types if user has cancelled screens whilst having some ReadOnly rights
                    'This is where there was a problem:
                    'Huge amount of logic which seemed to be unnecessary was trying to keep two related modal screens in sync. The whole
                    'process can be simplified if we just assume both modal screens can be "inserts" or "updates" and get exactly the
                    'same current state permissions so in that respect, they are mirror screens (thereby removing all the silly logic
                    'which doesn't work). We can get the exact same current state permissions on both screens if we just open the parent
                    'screen in this simple accepted way. The parent screen will have already been refreshed when its grid refreshes so
                    'there's no need to be terribly clever.

                    If (result.Result <> DialogResult.Cancel) OrElse result.HasRowVersionValidation Then
                        ' Same reload rule as the contact add button: reload on any non-cancel
                        ' result or when row version validation is flagged.
                        _cfg.Refresh()
                    End If
                End If
            End With

        End Sub

#End Region

#Region "Key down methods"

        ''' <summary>
        ''' Maps keyboard shortcuts onto the screen. F7 and F8 move focus. F12 and F11 only move
        ''' focus to the active tab's Save or Cancel button. Alt+S and Alt+C also run the handler,
        ''' but only when that button currently has Update permission. Only the Main and Contact
        ''' tabs have save and cancel shortcuts.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            ' Inside this block a leading dot refers to _cfg itself, so .Fields and .BusinessLogic
            ' both go through the configuration.
            With _cfg

                'F7 = Previous control
                If e.KeyCode = Keys.F7 Then

                    ' False as the direction steps backwards through the tab order from the
                    ' focused control.
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                    'F8 = Next control
                ElseIf e.KeyCode = Keys.F8 Then

                    ' True steps forwards from the focused control.
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    'F12 = Save & Stay
                ElseIf e.KeyCode = Keys.F12 Then

                    'Main Save
                    If .Fields.Tabs.SelectedTab = "Main" Then
                        ' Select only focuses the Save button and does not run its click handler.
                        _cfg.Fields.MainSaveButton.Select()
                    End If

                    'Contact Save
                    If .Fields.Tabs.SelectedTab = "Contact" Then
                        ' Focuses the Contact tab's Save button without saving.
                        _cfg.Fields.ContactSaveButton.Select()
                    End If


                    'Alt S = Save & Close
                ElseIf e.Alt And e.KeyCode = Keys.S Then

                    'Main Save
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Update _
                        AndAlso .Fields.Tabs.SelectedTab = "Main" Then

                        ' Focus is moved to the button first so that any editor with focus loses
                        ' it before the save runs.
                        .Fields.MainSaveButton.Select()
                        ' Nothing is passed for sender and e because MainSaveButton_Click reads
                        ' neither; it rechecks the permission itself before saving.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

                    End If

                    'Contact Save
                    If .Fields.ContactSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Update _
                        AndAlso .Fields.Tabs.SelectedTab = "Contact" Then

                        ' Focusing the button first ends any edit in progress in the contact grid
                        ' before the save reads it.
                        .Fields.ContactSaveButton.Select()
                        ' ContactSaveButton_Click saves the contact grid rows.
                        .BusinessLogic.ContactSaveButton_Click(Nothing, Nothing)

                    End If

                    'F11 = Cancel
                ElseIf e.KeyCode = Keys.F11 Then

                    'Main Cancel
                    If .Fields.Tabs.SelectedTab = "Main" Then
                        ' F11 only focuses Cancel, mirroring how F12 treats Save.
                        _cfg.Fields.MainCancelButton.Select()
                    End If

                    'Contact Cancel
                    If .Fields.Tabs.SelectedTab = "Contact" Then
                        ' Focuses the Contact tab's Cancel button without cancelling.
                        _cfg.Fields.ContactCancelButton.Select()
                    End If

                    'Alt C = Cancel
                ElseIf e.Alt And e.KeyCode = Keys.C Then

                    'Main Cancel
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Update _
                        AndAlso .Fields.Tabs.SelectedTab = "Main" Then

                        ' Focuses Cancel before running the cancel handler, in the same order as
                        ' the Alt+S save path.
                        .Fields.MainCancelButton.Select()
                        ' Both tabs' Cancel buttons share CancelButton_Click. It closes the screen
                        ' in add mode and otherwise reloads the whole screen.
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)

                    End If

                    'Contact Cancel
                    If .Fields.ContactCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Update _
                        AndAlso .Fields.Tabs.SelectedTab = "Contact" Then

                        .Fields.ContactCancelButton.Select()
                        ' The Contact tab's cancel also runs the shared handler, so it reverts the
                        ' Main tab too, not just the grid.
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)

                    End If

                End If

            End With

        End Sub

#End Region

#Region "Grid refresh methods"

        ''' <summary>
        ''' Sets up the contact grid on first use, then reloads its data only when needed.
        ''' </summary>
        Public Sub RefreshGrids_ContactTab(sender As Object, e As EventArgs)

            If Not _cfg.Fields.ContactGrid.IsInitialised Then
                ' The grid must be initialised before Refresh_ContactGrid fills it.
                _cfg.Fields.ContactGrid.Initialise()
            End If

            ' Reload when the screen is not yet initialised, the grid has unsaved edits, or the
            ' cached ContactGrid_DATA is no longer valid. Example: initialised, grid clean and
            ' cache valid gives Not (True AndAlso True) OrElse False, which is False, so the
            ' reload is skipped.
            If Not (_cfg.IsInitialised AndAlso (Not _cfg.Fields.ContactGrid.IsDirty)) OrElse (Not ContactGrid_DATA.IsValid()) Then
                ' The data binder owns the query and the filling of the grid.
                _cfg.DataBinder.Refresh_ContactGrid()
            End If

        End Sub

        ''' <summary>
        ''' Reloads the contact-log grid according to the tab's filter controls.
        ''' </summary>
        Public Sub RefreshGrids_ContactLogTab(sender As Object, e As EventArgs)

            ' Returns at once while a tab filter refresh is already running, so nothing is
            ' reloaded part-way through it.
            If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub

            'user might be rapidly clicking the combo - so bug out if filter/controls are being
            'cleared momentarily or if they are refreshing
            If _cfg.TabFilterEventTally.HasEvents Then Exit Sub

            ' Invalid filter values clear the grid instead of querying, so rows left over from a
            ' previous filter are not shown.
            If _cfg.DataBinder.ContactLogTabFilters_IsValid() Then
                If Not _cfg.Fields.ContactLogGrid.IsInitialised Then
                    ' Initialised on first use, as with the contact grid.
                    _cfg.Fields.ContactLogGrid.Initialise()
                End If

                ' Uses the same reload rule as the contact grid: not initialised, dirty grid, or
                ' invalid ContactLogGrid_DATA cache.
                If Not (_cfg.IsInitialised AndAlso (Not _cfg.Fields.ContactLogGrid.IsDirty)) OrElse (Not ContactLogGrid_DATA.IsValid()) Then
                    _cfg.DataBinder.Refresh_ContactLogGrid()
                End If
            Else
                ' Clearing empties the grid without a data call.
                _cfg.Fields.ContactLogGrid.Clear()
            End If

        End Sub

#End Region

#Region "Grid Changed methods"

        ''' <summary>
        ''' Stamps a row's validity into its hidden COLUMN_ISVALID cell, which ContactGrid_IsValid
        ''' later reads, and then recalculates the Contact tab's permissions.
        ''' </summary>
        Public Sub ContactGrid_GridChanged(sender As Object, row As GridRow)

            ' row can be Nothing for changes not tied to one row; the permission refresh still
            ' runs in that case.
            If row IsNot Nothing Then
                row.Value(Fields.ContactGrid_Columns.COLUMN_ISVALID) = ContactGrid_RowIsValid(row)
            End If

            ' Passing the grid name tells the permission refresh which grid triggered the change.
            Contact_RefreshControlPermissions(UserInteractionType.GridChanged, _cfg.Fields.ContactGrid.Name)

        End Sub

        ''' <summary>
        ''' Runs the grid-changed logic first, then makes the key-contact and purchase-order-contact
        ''' ticks exclusive, so at most one row keeps each tick.
        ''' </summary>
        Public Sub ContactGrid_CellValueChanged(sender As Object, column As GridColumn, row As GridRow)

            ' Inside this block a leading dot refers to _cfg.Fields, so .ContactGrid is the
            ' screen's contact grid.
            With _cfg.Fields

                'Grid changed
                Me.ContactGrid_GridChanged(sender, row)

                'Key Contact checkbox logic
                If column Is Fields.ContactGrid_Columns.IsKeyContact AndAlso row.Value(column) Then
                    'Just selected this row as a key contact, so deselect all other rows as key contact
                    For Each dr As DataRow In .ContactGrid.Data.Rows
                        ' Rows are matched by ContactID; the clicked row keeps its tick and each
                        ' row with a different ID has its flag cleared directly in the underlying
                        ' DataTable. Unticking a row leaves the others untouched, because the
                        ' block only runs when the new value is True.
                        If dr.Field(Of Integer?)(Common.DAL.Silos.Contact.Fields.CONTACTID) <> row.Value(Fields.ContactGrid_Columns.ContactID) Then
                            ' Writing to the DataRow updates the grid's data without raising this
                            ' handler for each cleared cell through the grid's column logic.
                            dr.SetField(Common.DAL.Silos.Contact.Fields.ISKEYCONTACT, False)
                        End If
                    Next
                End If

                'Purchase Order Contact checkbox logic
                If column Is Fields.ContactGrid_Columns.IsPurchaseOrderContact AndAlso row.Value(column) Then
                    'Just selected this row as a Purchase Order Contact, so deselect all other rows as Purchase Order Contact
                    For Each dr As DataRow In .ContactGrid.Data.Rows
                        ' Same exclusivity rule as the key contact, applied to the purchase-order
                        ' flag.
                        If dr.Field(Of Integer?)(Common.DAL.Silos.Contact.Fields.CONTACTID) <> row.Value(Fields.ContactGrid_Columns.ContactID) Then
                            ' Clears the purchase-order flag on each row that does not match the
                            ' clicked ContactID.
                            dr.SetField(Common.DAL.Silos.Contact.Fields.ISPURCHASEORDERCONTACT, False)
                        End If
                    Next
                End If

            End With

        End Sub

#End Region

#Region "Button Click methods"

        ''' <summary>
        ''' Dispatches grid button clicks by button name. The string must match the column's button
        ''' name exactly, and unknown names do nothing.
        ''' </summary>
        Public Sub ContactGrid_ButtonClick(sender As Object, ByVal buttonName As String, ByVal row As GridRow)

            ' Inside this block a leading dot refers to _cfg.Fields.
            With _cfg.Fields

                ' Only the contact edit button is handled here.
                Select Case buttonName

                    ' This name is also passed in by ContactGrid_RowDoubleClick.
                    Case "CONTACTGRID_EDITCONTACTBUTTON"

                        ' A row without a ContactID, such as an unsaved new row, has nothing to
                        ' edit.
                        If row.Value(Fields.ContactGrid_Columns.ContactID) Is Nothing Then Exit Sub

                        ' Passing ContactID instead of SupplierID opens the editor on an existing
                        ' contact.
                        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Contact.Editor.Configuration), New Contact.Editor.SpawnParameters() With {.ContactID = row.Value(Fields.ContactGrid_Columns.ContactID)})

                        ' Reload on any non-cancel result, or when the dialog flags row version
                        ' validation.
                        If (result.Result <> DialogResult.Cancel) OrElse result.HasRowVersionValidation Then
                            ' Reloads the whole screen, including the contact grid and tab state.
                            _cfg.Refresh()
                        End If

                End Select

            End With

        End Sub

        ''' <summary>
        ''' Contact-log counterpart of ContactGrid_ButtonClick, dispatched by button name in the
        ''' same way.
        ''' </summary>
        Public Sub ContactLogGrid_ButtonClick(sender As Object, ByVal buttonName As String, ByVal row As GridRow)

            ' Inside this block a leading dot refers to _cfg.Fields.
            With _cfg.Fields

                ' Only the contact-log edit button is handled here.
                Select Case buttonName

                    ' This name is also passed in by ContactLogGrid_RowDoubleClick.
                    Case "CONTACTLOGGRID_EDITCONTACTLOG_SUPPLIERBUTTON"

                        ' Rows with no ContactLogID are ignored.
                        If row.Value(Fields.ContactLogGrid_Columns.ContactLogID) Is Nothing Then Exit Sub

                        ' Opens the supplier contact-log editor on the selected entry.
                        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(ContactLog_Supplier.Editor.Configuration), New ContactLog_Supplier.Editor.SpawnParameters() With {.ContactLogID = row.Value(Fields.ContactLogGrid_Columns.ContactLogID)})

                        ' Same reload rule as the other editor dialogs.
                        If (result.Result <> DialogResult.Cancel) OrElse result.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If

                End Select

            End With

        End Sub

#End Region

#Region "Grid Events methods"
        ''' <summary>
        ''' Shows the stored save error for a row when its error button cell is clicked. Clicks on
        ''' any other column are ignored.
        ''' </summary>
        Friend Sub ContactGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)

            ' Inside this block a leading dot refers to _cfg.Fields.
            With _cfg.Fields

                ' Only the error button column reacts to a click.
                If column.Equals(Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON) Then
                    ' The error flag and error text are per-row cells, filled in after a failed
                    ' grid save.
                    If row.Value(Fields.ContactGrid_Columns.COLUMN_ERRORFLAG) Then
                        ' A flagged row with empty text still produces a message, so the user
                        ' always gets feedback.
                        If row.Value(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                            'We have an error message so show it to the user
                            MessageBoxHelper.ShowOK(row.Value(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT))
                        Else
                            'We haven't got an error message for some reason so show a standard error message
                            MessageBoxHelper.ShowOK("The error message could not be retrieved")
                        End If

                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' A double-click acts like the edit button only when that button is usable. Update always
        ''' qualifies, and ReadOnly qualifies only if the button is neither a data action nor modal.
        ''' Example: ReadOnly, IsDataAction False and IsModal False opens the editor, while None
        ''' does nothing.
        ''' </summary>
        Friend Sub ContactGrid_RowDoubleClick(sender As Object, row As GridRow)

            ' Inside this block a leading dot refers to _cfg.Fields.
            With _cfg.Fields
                'Redirect a row double click to the edit button ONLY if we have access to it
                'i.e. We have at least ReadOnly or Update permissions and it's not to do with saving data
                If (Fields.ContactGrid_Columns.EditContactButton.ControlPermissions.CurrentPermissionType = PermissionType.Update) _
                OrElse (Fields.ContactGrid_Columns.EditContactButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly _
                AndAlso (Not Fields.ContactGrid_Columns.EditContactButton.IsDataAction AndAlso Not Fields.ContactGrid_Columns.EditContactButton.ControlPermissions.IsModal)) Then
                    'Simulate a click on this grid's "edit" button column
                    ContactGrid_ButtonClick(sender, "CONTACTGRID_EDITCONTACTBUTTON", row)
                End If
            End With

        End Sub

        ''' <summary>
        ''' Applies the same double-click gate to the contact-log edit button.
        ''' </summary>
        Friend Sub ContactLogGrid_RowDoubleClick(sender As Object, row As GridRow)

            ' Inside this block a leading dot refers to _cfg.Fields.
            With _cfg.Fields

                'Redirect a row double click to the edit button ONLY if we have access to it
                'i.e. We have at least ReadOnly or Update permissions and it's not to do with saving data
                If (Fields.ContactLogGrid_Columns.EditContactLog_SupplierButton.ControlPermissions.CurrentPermissionType = PermissionType.Update) _
                OrElse (Fields.ContactLogGrid_Columns.EditContactLog_SupplierButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly _
                AndAlso (Not Fields.ContactLogGrid_Columns.EditContactLog_SupplierButton.IsDataAction AndAlso Not Fields.ContactLogGrid_Columns.EditContactLog_SupplierButton.ControlPermissions.IsModal)) Then

                    'Simulate a click on this grid's "edit" button column
                    ContactLogGrid_ButtonClick(sender, "CONTACTLOGGRID_EDITCONTACTLOG_SUPPLIERBUTTON", row)

                End If

            End With

        End Sub


#End Region


#Region "TextChanged methods"
        ''' <summary>
        ''' Handles a change to the contact-log contact filter by dropping the grid's cached data
        ''' and forcing a reload with the new filter value.
        ''' </summary>
        Public Sub ContactLog_ContactIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            ' Exceptions are recorded for the screen's critical-error path instead of propagating
            ' to the caller.
            Try
                ' Inside this block a leading dot refers to _cfg.Fields.
                With _cfg.Fields

                    ' While the tally is raised, any RefreshGrids_ContactLogTab call set off by
                    ' the cache invalidation exits early through HasEvents.
                    _cfg.TabFilterEventTally.Increment()
                    ' Dropping the cache makes ContactLogGrid_DATA.IsValid return False, so the
                    ' reload condition holds.
                    ContactLogGrid_DATA.CacheItem = Nothing 'Invalidate the grid data
                    ' The tally must be lowered before the next call, or that call would also exit
                    ' early and the grid would not reload.
                    _cfg.TabFilterEventTally.Decrement()
                    ' The reload is called directly with the same sender and event arguments.
                    _cfg.BusinessLogic.RefreshGrids_ContactLogTab(sender, e) 'Force a reload of the grid anyway for the filters as data cache invalidation won't be calling this method
                End With
            Catch ex1 As Common.Structures.ScreenDataException
                ' ScreenDataException carries its own error type, parameter text and user-facing
                ' message.
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception is recorded as an unhandled screen error, with the stack
                ' trace as the parameter text.
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' Either catch sets the abort flag, and the Finally block then passes the screen
                ' to the main form's critical-error handling.
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Fills the six read-only address boxes from the address record named by MainAddressID, or
        ''' empties them all when there is no ID. Each box makes its own Address.Get call with the
        ''' same ID.
        ''' </summary>
        Public Sub MainAddressID_TextChanged(sender As Object, e As System.EventArgs)

            ' Exceptions are recorded for the screen's critical-error path instead of propagating.
            Try
                ' Inside this block a leading dot refers to _cfg.Fields.
                With _cfg.Fields

                    ' HasValue guards each lookup, so Address.Get is never called without an ID.
                    If .MainAddressID.HasValue Then
                        ' GetSingleValue reads one column of the returned address as a String.
                        .Address1TextBox.Value = Common.Helpers.RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.ADDRESS1)
                    Else
                        ' With no address, each box is set to Nothing rather than left holding the
                        ' previous address.
                        .Address1TextBox.Value = Nothing
                    End If

                    If .MainAddressID.HasValue Then
                        .Address2TextBox.Value = Common.Helpers.RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.ADDRESS2)
                    Else
                        .Address2TextBox.Value = Nothing
                    End If

                    If .MainAddressID.HasValue Then
                        .Address3TextBox.Value = Common.Helpers.RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.ADDRESS3)
                    Else
                        .Address3TextBox.Value = Nothing
                    End If

                    If .MainAddressID.HasValue Then
                        .CountyTextBox.Value = Common.Helpers.RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.COUNTY)
                    Else
                        .CountyTextBox.Value = Nothing
                    End If

                    If .MainAddressID.HasValue Then
                        .PostcodeTextBox.Value = Common.Helpers.RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.POSTCODE)
                    Else
                        .PostcodeTextBox.Value = Nothing
                    End If

                    If .MainAddressID.HasValue Then
                        ' Town is filled last, but its position on the form is set elsewhere.
                        .TownTextBox.Value = Common.Helpers.RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.TOWN)
                    Else
                        .TownTextBox.Value = Nothing
                    End If

                End With

            Catch ex1 As ScreenDataException
                ' Same exception routing as the other handlers.
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                ' Other exceptions are recorded as unhandled screen errors.
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' Escalates to the main form once the abort flag is set.
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Every Main-tab field handler from here down follows this pattern: mark the binder dirty,
        ''' then re-run Main_RefreshControlPermissions. The first edit locks the rest of the form
        ''' and enables Save once the tab is valid.
        ''' </summary>
        Public Sub IsActiveCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

            ' Exceptions are recorded for the screen's critical-error path instead of propagating.
            Try
                With _cfg.Fields

                    ' Setting the dirty flag before the refresh is required, since the refresh
                    ' reads it.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Other)

                End With

            Catch ex1 As ScreenDataException
                ' Same exception routing as the other handlers.
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' Escalates to the main form once the abort flag is set.
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Fax changes take part only in the dirty state; the fax value is not checked by
        ''' Main_IsValid.
        ''' </summary>
        Public Sub MainFaxTextBox_TextChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields

                    ' Marks unsaved changes so that Save and Cancel become available.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Other)

                End With

            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Phone changes only affect the dirty state as well.
        ''' </summary>
        Public Sub MainPhoneTextBox_TextChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields

                    ' Marks unsaved changes.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Other)

                End With

            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Notes changes count as unsaved edits like any other field.
        ''' </summary>
        Public Sub NotesTextBox_TextChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields

                    ' Marks unsaved changes.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Other)

                End With

            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Changes to the account reference count as unsaved edits.
        ''' </summary>
        Public Sub SageAccountRefTextBox_TextChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields

                    ' Marks unsaved changes.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Other)

                End With

            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Supplier name is one of the two fields Main_IsValid requires, so this refresh can also
        ''' switch Save between None and Update.
        ''' </summary>
        Public Sub SupplierNameTextBox_TextChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields

                    ' Marks unsaved changes.
                    _cfg.DataBinder.IsDirty = True
                    ' Re-evaluates validity, so clearing the name disables Save.
                    Main_RefreshControlPermissions(UserInteractionType.Other)

                End With

            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Supplier type is the other field Main_IsValid requires.
        ''' </summary>
        Public Sub SupplierTypeIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields

                    ' Marks unsaved changes.
                    _cfg.DataBinder.IsDirty = True
                    ' Re-evaluates validity, so Save depends on a type being selected.
                    Main_RefreshControlPermissions(UserInteractionType.Other)

                End With

            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' VAT number changes only affect the dirty state.
        ''' </summary>
        Public Sub VATNoTextBox_TextChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields

                    ' Marks unsaved changes.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Other)

                End With

            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region "Control Permissions & IsDirty methods"

        ''' <summary>
        ''' Remembers the Main tab's last dirty state so the form-wide lock is only rewritten when
        ''' the state changes. It starts as False, so a first call on a clean screen skips the lock
        ''' block.
        ''' </summary>
        Dim _lastGridIsDirty As Boolean

        ''' <summary>
        ''' Recomputes Main-tab button permissions from the binder's dirty flag and Main_IsValid.
        ''' When the dirty state changes, it also locks or unlocks the rest of the application.
        ''' Example: the first keystroke takes isDirty from False to True, which makes the form
        ''' modal, sets menus and other tabs to ReadOnly, and disables Delete.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            ' canEdit is fixed at True here, so isValid is simply the result of Main_IsValid.
            Dim canEdit As Boolean = True
            Dim newCP As PermissionType
            Dim newNACP As PermissionType

            With _cfg.Fields

                ' Only the data binder's flag counts on the Main tab; the contact grid's dirty
                ' state is handled separately.
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isValid As Boolean = canEdit And Main_IsValid()

                ' The lock block runs only when the dirty state changes, so repeated edits do not
                ' reapply the window-wide permissions.
                If Not isDirty = _lastGridIsDirty Then
                    _lastGridIsDirty = isDirty

                    ' The main form is made modal while edits are pending.
                    App.MainForm.IsModal = isDirty

                    If isDirty Then
                        ' While dirty, other windows and menus become ReadOnly, and non-active
                        ' areas such as Delete become None.
                        newCP = PermissionType.ReadOnly
                        newNACP = PermissionType.None
                    Else
                        ' Once clean, everything returns to Update.
                        newCP = PermissionType.Update
                        newNACP = PermissionType.Update
                    End If
                    'Set Control Permissions
                    App.MainForm.SetNonActiveWindows(newCP, newNACP)
                    ' The menus receive the same modal permission as the other windows.
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = newCP
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = newCP

                    ' Excluding "Main" keeps the tab being edited usable while the others are
                    ' locked.
                    SetScreenTabModalPermissionType("Main", newCP)

                    ' Delete uses the non-active permission, so the record cannot be deleted while
                    ' edits are pending.
                    .DeleteButton.ControlPermissions.ModalPermissionType = newNACP

                End If

                'Main Save
                If isDirty AndAlso isValid Then
                    ' Save needs both unsaved changes and a valid tab. Example: a name entered but
                    ' no type selected makes Main_IsValid False, so Save stays None.
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Update
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.None
                End If

                'Main Cancel
                If isDirty OrElse Not .SupplierID.HasValue Then
                    ' Cancel is on while dirty, and always in add mode (no SupplierID), so a new
                    ' screen can be abandoned.
                    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Update
                Else
                    ' Nothing to cancel on a clean, saved record.
                    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.None
                End If

            End With

        End Sub

        ''' <summary>
        ''' This separate flag lets the Contact tab track its own changes between dirty and clean,
        ''' even though both methods write the same App.MainForm.IsModal.
        ''' </summary>
        Dim _lastContactGridIsDirty As Boolean
        ''' <summary>
        ''' Contact-tab counterpart of Main_RefreshControlPermissions. It treats either the binder
        ''' or the contact grid as dirty, and also gates the add and edit contact buttons.
        ''' </summary>
        Public Sub Contact_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            ' canEdit is fixed at True, so isValid equals ContactGrid_IsValid.
            Dim canEdit As Boolean = True
            Dim newCP As PermissionType
            Dim newNACP As PermissionType

            With _cfg.Fields

                ' Either source being dirty counts: binder True with grid False gives True.
                Dim isDirty As Boolean = (_cfg.DataBinder.IsDirty Or _cfg.Fields.ContactGrid.IsDirty)
                Dim isValid As Boolean = canEdit And ContactGrid_IsValid()

                ' As on the Main tab, the lock is rewritten only when the dirty state changes.
                If Not isDirty = _lastContactGridIsDirty Then
                    _lastContactGridIsDirty = isDirty

                    ' The main form is made modal while edits are pending.
                    App.MainForm.IsModal = isDirty

                    If isDirty Then
                        ' While dirty, other areas become ReadOnly and non-active areas become
                        ' None.
                        newCP = PermissionType.ReadOnly
                        newNACP = PermissionType.None
                    Else
                        ' Once clean, everything returns to Update.
                        newCP = PermissionType.Update
                        newNACP = PermissionType.Update
                    End If
                    'Set Control Permissions
                    App.MainForm.SetNonActiveWindows(newCP, newNACP)

                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = newCP
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = newCP

                    ' Leaves the Contact tab usable and locks Main and ContactLog.
                    SetScreenTabModalPermissionType("Contact", newCP)

                    ' Delete and adding a contact get the non-active permission, so both are None
                    ' while the grid has pending edits.
                    .DeleteButton.ControlPermissions.ModalPermissionType = newNACP
                    .Contact_AddContactButton.ControlPermissions.ModalPermissionType = newNACP
                    ' The row edit button drops to ReadOnly rather than None, which feeds the
                    ' double-click gate in ContactGrid_RowDoubleClick.
                    Fields.ContactGrid_Columns.EditContactButton.ControlPermissions.ModalPermissionType = newCP
                End If

                'Contact Save
                If isDirty AndAlso isValid Then
                    ' Grid save needs pending changes and all rows valid.
                    .ContactSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Update
                Else
                    .ContactSaveButton.ControlPermissions.ModalPermissionType = PermissionType.None
                End If

                'Contact Cancel
                If isDirty OrElse Not .SupplierID.HasValue Then
                    ' Cancel is available while dirty, or when no SupplierID exists yet.
                    .ContactCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Update
                Else
                    ' Nothing to cancel on a clean, saved record.
                    .ContactCancelButton.ControlPermissions.ModalPermissionType = PermissionType.None
                End If

                'Set the readonly column properties to be dependent on the Contact save button permissions
                .ContactGrid.ApplyPermissionType()

            End With

        End Sub


        ''' <summary>
        ''' Applies one modal permission to each tab except the named one. A name that matches none
        ''' of "Main", "Contact" or "ContactLog" applies it to all three.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As PermissionType)

            ' Inside this block a leading dot refers to _cfg.Fields.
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


#End Region


#Region "Valid methods"

        'Main Tab
        Public Function Main_IsValid() As Boolean

            ' Requires both a supplier name and a supplier type; the first one missing returns
            ' False.
            With _cfg.Fields

                'Supplier Name
                If .SupplierNameTextBox.Value Is Nothing Then Return False

                'Supplier Type
                If .SupplierTypeIDComboBox.SelectedValue Is Nothing Then Return False

            End With

            ' Both required values are present.
            Return True

        End Function

        ''' <summary>
        ''' Reports whether the contact grid may be saved. Rows are judged by their stamped
        ''' COLUMN_ISVALID cell, and a dirty new current row is checked directly.
        ''' </summary>
        Public Function ContactGrid_IsValid() As Boolean

            ' Inside this block a leading dot refers to _cfg.Fields.
            With _cfg.Fields

                'if no access then no changes to check
                If .ContactGrid.ControlPermissions.CurrentPermissionType = PermissionType.None OrElse .ContactGrid.Data Is Nothing Then Return True

                'check all existing rows are valid
                Dim invalidRows = From row In .ContactGrid.Data _
                                  Where Not row.Field(Of Boolean?)(Fields.ContactGrid_Columns.COLUMN_ISVALID.ColumnName) _
                                  Select row

                'if there are no invalid rows then check the new current row
                If Not invalidRows.Any() AndAlso .ContactGrid.IsDirty AndAlso .ContactGrid.IsCurrentRowNew Then
                    ' A new current row is passed through ContactGrid_RowIsValid, with True asking
                    ' CurrentRow for the row.
                    Return ContactGrid_RowIsValid(.ContactGrid.CurrentRow(True))
                Else
                    ' Any row stamped invalid makes the whole grid invalid.
                    Return Not invalidRows.Any()
                End If

            End With

        End Function

        ''' <summary>
        ''' Row-level rule whose result is stamped into COLUMN_ISVALID by ContactGrid_GridChanged;
        ''' as written it accepts every row.
        ''' </summary>
        Public Function ContactGrid_RowIsValid(row As GridRow) As Boolean

            With _cfg.Fields

            End With

            ' Every row passes this check.
            Return True

        End Function


#End Region

#Region "Refresh State methods"

        ''' <summary>
        ''' Builds the screen state from SupplierID. The first argument is True in add mode and is
        ''' read back as State.Add by RefreshState.
        ''' </summary>
        Protected Function GetState() As State

            ' Inside this block a leading dot refers to _cfg.Fields.
            With _cfg.Fields
                ' The two arguments are always opposite, since both come from the same HasValue.
                Return New State(Not .SupplierID.HasValue, .SupplierID.HasValue)
            End With
        End Function

        ''' <summary>
        ''' Resets tab, Save and Delete state permissions, applies the add-mode restrictions, then
        ''' pushes the result to the controls. Reset must come before the restrictions, and Apply
        ''' must come last, or stale or half-set states would show.
        ''' </summary>
        Public Sub RefreshState()

            ' Exceptions are recorded for the screen's critical-error path instead of propagating.
            Try
                ' Skipped while a tab filter refresh is running.
                If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub

                ' Inside this block a leading dot refers to _cfg.Fields.
                With _cfg.Fields
                    ' State is read once, so every add-mode check below uses the same SupplierID
                    ' snapshot.
                    Dim s As State = GetState()

                    'Reset All
                    .MainTab.ControlPermissions.ResetState()
                    ' Resets the Contact tab's state permission.
                    .ContactTab.ControlPermissions.ResetState()
                    ' Resets the ContactLog tab's state permission.
                    .ContactLogTab.ControlPermissions.ResetState()

                    ' Checks against the selected tab's name, so these resets only touch the tab
                    ' currently shown.
                    If .Tabs.SelectedTab = .ContactTab.Name Then .ContactTab.ControlPermissions.ResetState()
                    ' The Contact Save button is reset only while its tab is selected.
                    If .Tabs.SelectedTab = .ContactTab.Name Then .ContactSaveButton.ControlPermissions.ResetState()

                    ' Resets the ContactLog tab again when it is the selected tab.
                    If .Tabs.SelectedTab = .ContactLogTab.Name Then .ContactLogTab.ControlPermissions.ResetState()

                    ' Delete is reset here and restricted again below in add mode.
                    .DeleteButton.ControlPermissions.ResetState()

                    ' Add mode means no SupplierID yet.
                    If s.Add Then

                        ' With no supplier saved yet, contacts have no parent to attach to, so the
                        ' tab is disabled.
                        .ContactTab.ControlPermissions.StatePermissionType = PermissionType.None 'Tab is disabled before screen is saved for the first time

                        ' Moves the user off a tab that has just been disabled.
                        If .Tabs.SelectedTab = .ContactTab.Name Then .Tabs.SelectDefaultTab()

                        ' This runs only if the Contact tab is still selected after
                        ' SelectDefaultTab.
                        If .Tabs.SelectedTab = .ContactTab.Name Then .ContactSaveButton.ControlPermissions.StatePermissionType = PermissionType.None
                    End If

                    ' Add mode also restricts the log tab.
                    If s.Add Then

                        ' The log tab is disabled for an unsaved supplier.
                        .ContactLogTab.ControlPermissions.StatePermissionType = PermissionType.None 'Tab is disabled before screen is saved for the first time

                        ' Moves the user off the disabled log tab.
                        If .Tabs.SelectedTab = .ContactLogTab.Name Then .Tabs.SelectDefaultTab()
                    End If

                    ' There is no stored record to delete in add mode.
                    If s.Add Then .DeleteButton.ControlPermissions.StatePermissionType = PermissionType.None

                    ' Apply pushes the state permissions onto the controls.
                    .DeleteButton.ControlPermissions.ApplyPermissionType()

                    ' Applies the Main tab's state permission.
                    .MainTab.ControlPermissions.ApplyPermissionType()
                    ' Applies the Contact tab's state permission.
                    .ContactTab.ControlPermissions.ApplyPermissionType()
                    ' Applies the ContactLog tab's state permission.
                    .ContactLogTab.ControlPermissions.ApplyPermissionType()

                    ' Tab-specific applies mirror the earlier tab-specific resets.
                    If .Tabs.SelectedTab = .ContactTab.Name Then .ContactTab.ControlPermissions.ApplyPermissionType()

                    ' Applies the Contact Save button only while its tab is selected.
                    If .Tabs.SelectedTab = .ContactTab.Name Then .ContactSaveButton.ControlPermissions.ApplyPermissionType()

                    ' Applies the ContactLog tab again when it is selected.
                    If .Tabs.SelectedTab = .ContactLogTab.Name Then .ContactLogTab.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex1 As ScreenDataException
                ' Same exception routing as the other handlers.
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                ' Other exceptions are recorded as unhandled screen errors.
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' Escalates to the main form once the abort flag is set.
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region "Save methods"

        'Main 
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            'If new record validate
            Dim mainSaved As Boolean = True
            ' updateSucceeded stays True in this method, so the reload depends only on mainSaved.
            Dim updateSucceeded As Boolean = True
            ' partialSave is set below but does not affect the outcome here.
            Dim partialSave As Boolean = False

            ' Inside this block a leading dot refers to _cfg.Fields.
            With _cfg.Fields

                'Permissions
                If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Update Then Exit Sub
                ' PreSave can stop the save before anything is written.
                If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

                ' The data binder performs the write and reports success.
                mainSaved = _cfg.DataBinder.Main_Save()

                ' Records that at least the main record was saved.
                If mainSaved Then partialSave = True

                ' On failure nothing is reloaded, so the user's entries stay on screen.
                If mainSaved And updateSucceeded Then
                    ' Reloads the screen after a successful save.
                    _cfg.Refresh()
                End If

            End With

        End Sub

        'Contact 
        Public Sub ContactSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            'If new record validate
            Dim preSaveOK As Boolean = True
            ' Becomes the result of ContactGrid_Save and decides between a full reload and a
            ' grid-only reload.
            Dim updateSucceeded As Boolean = True
            ' partialSave records whether the grid reported partial success.
            Dim partialSave As Boolean = False

            ' Inside this block a leading dot refers to _cfg.Fields.
            With _cfg.Fields

                'Permissions
                If Not .ContactSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Update Then Exit Sub

                ' preSaveOK is initialised True and not changed, so this branch runs whenever the
                ' permission check passed.
                If preSaveOK Then

                    'We can save even if the supplier record hasn't been saved
                    If updateSucceeded Then updateSucceeded = _cfg.DataBinder.ContactGrid_Save() 'Force save so that we process each row regardless

                    ' The grid reports partial success when some rows saved and some did not.
                    If .ContactGrid.IsPartialSuccess Then partialSave = True

                    If .ContactGrid.HasError Then
                        ' Builds the summary from the grid's error count. Example: ErrorCount 2
                        ' gives "2 record(s) could not be saved. …".
                        .ContactGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .ContactGrid.ErrorCount)
                    Else
                        ' A clean save clears any earlier message.
                        .ContactGrid.SaveErrorMessage = Nothing
                    End If


                End If

                ' A fully successful save reloads the whole screen.
                If preSaveOK And updateSucceeded Then
                    ' Reloads the screen after a successful grid save.
                    _cfg.Refresh()

                Else
                    'Part succeeded and part failed so need to refresh to get the updated row version / error text
                    If preSaveOK Then
                        ' On failure only the grid is reloaded, picking up new row versions and
                        ' per-row error text, while the rest of the screen is left alone.
                        _cfg.DataBinder.Refresh_ContactGrid() 'Force refresh for rowversion/error update
                        ' The summary message is shown after the reload, so the error icons are
                        ' already visible.
                        If .ContactGrid.HasError Then MessageBoxHelper.ShowOK(.ContactGrid.SaveErrorMessage)
                    End If

                End If
            End With

        End Sub

#End Region

#Region "Cancel methods"

        ''' <summary>
        ''' In add mode the screen is closed outright; otherwise it is reloaded, which discards
        ''' pending edits on every tab.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            ' Inside this block a leading dot refers to _cfg.Fields.
            With _cfg.Fields

                'Add mode, just close screen
                If Not .SupplierID.HasValue Then
                    ' Clearing the dirty flag first lets the next call see a change back to clean
                    ' and unlock the other windows before the screen closes.
                    _cfg.DataBinder.IsDirty = False
                    ' Runs the permission refresh with the Cancel interaction type.
                    Main_RefreshControlPermissions(UserInteractionType.Cancel)
                    ' Closes the screen after the main form has been unlocked.
                    App.MainForm.CloseScreen(_cfg)
                Else
                    ' For a saved record, the reload restores the stored values.
                    _cfg.Refresh()
                End If

            End With

        End Sub

#End Region

#Region "Delete methods"

        ''' <summary>
        ''' Asks for confirmation, deletes through the data binder, and closes the screen only when
        ''' the delete reports success. On failure or No, the screen stays open unchanged.
        ''' </summary>
        Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            ' Inside this block a leading dot refers to _cfg.Fields.
            With _cfg.Fields

                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?") = DialogResult.Yes Then

                    ' Starts as False, so the screen only closes on an explicit success.
                    Dim deleteSucceeded As Boolean = False

                    ' The data binder performs the delete.
                    deleteSucceeded = _cfg.DataBinder.Delete()

                    'Close Screen if successful
                    If deleteSucceeded Then
                        ' Closes the screen once the record is gone.
                        App.MainForm.CloseScreen(_cfg)
                    End If

                End If

            End With

        End Sub

#End Region

        ''' <summary>
        ''' When focus leaves the contact grid, an invalid new row is discarded, so the grid is left
        ''' holding only valid rows.
        ''' </summary>
        Friend Sub ContactGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)

            ' Inside this block a leading dot refers to _cfg.Fields.
            With _cfg.Fields

                ' The Nothing check comes first, so an empty selection does not fault on IsNewRow.
                If Not .ContactGrid.CurrentRow(False) Is Nothing AndAlso .ContactGrid.CurrentRow(False).IsNewRow AndAlso Not ContactGrid_RowIsValid(.ContactGrid.CurrentRow(True)) Then
                    ' Removes the invalid new row from the grid.
                    .ContactGrid.DeleteCurrentRow()
                End If

            End With

        End Sub

        ''' <summary>
        ''' Writes record counts into the Contacts and Log tab captions for a saved supplier, and
        ''' uses plain captions in add mode. Example: counts 3 and 5 give "Contacts (3)" and "Log
        ''' (5)".
        ''' </summary>
        Friend Sub ApplyTabCount()

            ' Inside this block a leading dot refers to _cfg.Fields.
            With _cfg.Fields

                ' Same test as SupplierID.HasValue, the condition used for add mode elsewhere.
                If .SupplierID IsNot Nothing Then

                    ' The count is read from the cached screen data in SCREENDATA, not queried
                    ' again.
                    .Tabs.SetCaption("Contact", "Contacts (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Supplier.Fields.CONTACTCOUNT) & ")")
                    ' The log count comes from the same cached record.
                    .Tabs.SetCaption("ContactLog", "Log (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Supplier.Fields.CONTACTLOGCOUNT) & ")")

                Else

                    ' Add mode has no counts to show.
                    .Tabs.SetCaption("Contact", "Contacts")
                    ' Plain caption for the log tab in add mode.
                    .Tabs.SetCaption("ContactLog", "Log")

                End If

            End With

        End Sub

    End Class

End Namespace
