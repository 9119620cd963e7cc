' Binds a single client record to the screen's controls and writes it back. RefreshControls blanks
' the controls on first use and calls LoadScreenData to fetch the client row into
' SCREENDATA.CacheItem. It then loads the lookup lists for the combo boxes and copies each column
' into its control, with WFSV events suppressed throughout. Refresh_ContactGrid and
' Refresh_ContactLogGrid load child rows for the current ClientID and overlay any rows that the
' last save left in the grid's ErrorData. Main_Save writes the header and stores the returned key
' in ClientID. ContactGrid_Save writes changed contact rows and gathers failed rows into ErrorData
' for the next grid refresh to show.
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.DAL

Namespace Client.Details
    ''' <summary>
    ''' Works entirely through _cfg.Fields for controls and keys, and through SCREENDATA,
    ''' ContactGrid_DATA, ContactLogGrid_DATA and TAB_CONTACTLOG_FILTER_DATA for the cache items it
    ''' loads.
    ''' </summary>
    Public Class DataBinder

#Disable Warning IDE0052 ' Remove unread private members
        ''' <summary>
        ''' Set once in the constructor; every method reads controls, keys and abort state through
        ''' it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
#Enable Warning IDE0052 ' Remove unread private members
        ''' <summary>
        ''' The code shown here only ever sets this to False: after a complete rebind and after a
        ''' successful Main_Save.
        ''' </summary>
        Public Property IsDirty As Boolean

        ''' <summary>
        ''' Keeps the configuration for all later calls; nothing is loaded until RefreshControls
        ''' runs.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            IsDirty = False

            _cfg = configuration
            IsDirty = False
        End Sub


#Region "Load and RefreshControls methods"

        ''' <summary>
        ''' Fills SCREENDATA.CacheItem with the client row for the current key, or clears it when
        ''' there is no key.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                If .ClientID IsNot Nothing Then
                    ' Fetches by key. A failed call, or any result other than exactly one row,
                    ' stops the load with a ScreenDataException, which passes out of
                    ' RefreshControls after its Finally has lifted event suppression.
                    Dim _clientSingleItem As CacheItem = RENNONOR.DataLayer.Client.Get(.ClientID)

                    If Not _clientSingleItem.Success Then Throw New ScreenDataException(_clientSingleItem)
                    If Not _clientSingleItem.IsSingleRow Then Throw New ScreenDataException(_clientSingleItem, True)

                    ' A row whose ClientID column is null is also rejected, so later reads always
                    ' work from a row that has a real key.
                    Dim testField = _clientSingleItem.Data.Rows(0).Field(Of Integer?)(Silos.Client.Fields.ClientID)
                    If Not testField.HasValue Then Throw New ScreenDataException("An error occurred filtering results for 'ContactLog_ContactIDFilterComboBox': 'ClientID' is NULL", True, Nothing, _clientSingleItem.ParameterText)
                    SCREENDATA.CacheItem = _clientSingleItem
                Else
                    ' With no key the cache item is cleared, which is why every read of
                    ' SCREENDATA.CacheItem in RefreshControls sits behind a ClientID check.
                    SCREENDATA.CacheItem = Nothing
                End If
            End With

        End Sub


        ''' <summary>
        ''' Works in two stages. On the first call (IsInitialised False) every control is blanked
        ''' and the key is taken from the spawn parameters. On every call the lookup lists are
        ''' reloaded and, when a key exists, each control is set from the cached client row.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields

                'Always suppress events while binding controls.
                WFSV.IsSuppressEvents = True
                Try

                'First stage initialises the screen for a new record.
                If Not _cfg.IsInitialised Then
                    ' Clearing MainAddressID here matters, because the address blocks further down
                    ' read it whenever ClientID is Nothing.
                    .ClientID = Nothing
                    .MainAddressID = Nothing
                    .AccountManagerUIDComboBox.SelectedValue = Nothing
                    .AccountRefTextBox.Value = Nothing
                    .ClientNameTextBox.Value = Nothing
                    .ClientShortNameTextBox.Value = Nothing
                    .ClientTypeIDComboBox.SelectedValue = Nothing
                    .IsActiveCheckBox.IsChecked = False
                    .KeyContactEmailTextBox.Value = Nothing
                    .KeyContactNameTextBox.Value = Nothing
                    .KeyContactPhoneTextBox.Value = Nothing
                    .MainFaxTextBox.Value = Nothing
                    .MainPhoneTextBox.Value = Nothing
                    .NotesTextBox.Value = Nothing
                    .VATNoTextBox.Value = Nothing
                    .Address1TextBox.Value = Nothing
                    .Address2TextBox.Value = Nothing
                    .Address3TextBox.Value = Nothing
                    .CountyTextBox.Value = Nothing
                    .PostcodeTextBox.Value = Nothing
                    .TownTextBox.Value = Nothing

                    'Set key on new screen.
                    .ClientID = _cfg.SpawnParameters.ClientID
                End If

                LoadScreenData()
                ' Exit Sub inside the Try still runs the Finally, so events are re-enabled, but
                ' IsDirty is left as it was.
                If _cfg.IsAbortAndClose Then
                    Exit Sub
                End If

                If .ClientID IsNot Nothing Then
                    ' Read only for an existing client. For a new record MainAddressID keeps its
                    ' current value, which is Nothing right after the first stage.
                    .MainAddressID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Client.Fields.MainAddressID)
                End If

                ' The second argument is True exactly when the screen holds a new record.
                ' Initialize fills the combo's list before SelectedValue is assigned, so the
                ' stored ID has an item to select.
                SCREENDATA.AccountManagerUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_List.Get(, .ClientID Is Nothing, True)
                If Not SCREENDATA.AccountManagerUIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.AccountManagerUIDComboBox_CACHEITEM)
                .AccountManagerUIDComboBox.Initialize(SCREENDATA.AccountManagerUIDComboBox_CACHEITEM.Data, DBUser_List.Fields.DBUserID, DBUser_List.Fields.DisplayName)
                If .ClientID IsNot Nothing Then
                    .AccountManagerUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Client.Fields.AccountManagerUID)
                End If
                If .ClientID IsNot Nothing Then
                    .AccountRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.AccountRef)
                End If
                If .ClientID IsNot Nothing Then
                    .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.ClientName)
                End If
                If .ClientID IsNot Nothing Then
                    .ClientShortNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.ClientShortName)
                End If

                ' Follows the same pattern as the account manager list, keyed on ClientTypeID with
                ' ClientTypeName as the display text.
                SCREENDATA.ClientTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ClientType.Get(.ClientID Is Nothing)
                If Not SCREENDATA.ClientTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ClientTypeIDComboBox_CACHEITEM)
                .ClientTypeIDComboBox.Initialize(SCREENDATA.ClientTypeIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.ClientType.Fields.ClientTypeID, ZALRONOR.Common.DAL.Silos.ClientType.Fields.ClientTypeName)
                If .ClientID IsNot Nothing Then
                    .ClientTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Client.Fields.ClientTypeID)
                End If
                If .ClientID IsNot Nothing Then
                    ' Read as a non-nullable Boolean, unlike the reads above, so the checkbox gets
                    ' a definite value for an existing client.
                    .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Client.Fields.IsActive)
                End If
                ' A brand-new client defaults to active: the first stage set the box to False and
                ' this replaces it with True. On later refreshes of an unsaved record
                ' IsInitialised is True, so the user's choice is kept.
                If .ClientID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .IsActiveCheckBox.IsChecked = True
                End If
                If .ClientID IsNot Nothing Then
                    .KeyContactEmailTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.KeyContactEmail)
                End If
                If .ClientID IsNot Nothing Then
                    .KeyContactNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.KeyContactName)
                End If
                If .ClientID IsNot Nothing Then
                    .KeyContactPhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.KeyContactPhone)
                End If
                If .ClientID IsNot Nothing Then
                    .MainFaxTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.MainFax)
                End If
                If .ClientID IsNot Nothing Then
                    .MainPhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.MainPhone)
                End If
                If .ClientID IsNot Nothing Then
                    .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.Notes)
                End If
                If .ClientID IsNot Nothing Then
                    .VATNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.VATNo)
                End If
                If .ClientID IsNot Nothing Then
                    .Address1TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.Address1)
                End If

                ' A record without a ClientID takes its address from the Address table through
                ' MainAddressID instead of from the client row. Each address field makes its own
                ' Address.Get call; for example, ClientID Nothing with MainAddressID 7 makes six
                ' lookups of address 7.
                If .ClientID Is Nothing AndAlso .MainAddressID IsNot Nothing Then
                    .Address1TextBox.Value = RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.Address1)
                End If

                If .ClientID IsNot Nothing Then
                    .Address2TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.Address2)
                End If

                If .ClientID Is Nothing AndAlso .MainAddressID IsNot Nothing Then
                    .Address2TextBox.Value = RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.Address2)
                End If

                If .ClientID IsNot Nothing Then
                    .Address3TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.Address3)
                End If

                If .ClientID Is Nothing AndAlso .MainAddressID IsNot Nothing Then
                    .Address3TextBox.Value = RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.Address3)
                End If

                If .ClientID IsNot Nothing Then
                    .CountyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.County)
                End If

                If .ClientID Is Nothing AndAlso .MainAddressID IsNot Nothing Then
                    .CountyTextBox.Value = RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.County)
                End If

                If .ClientID IsNot Nothing Then
                    .PostcodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.Postcode)
                End If

                If .ClientID Is Nothing AndAlso .MainAddressID IsNot Nothing Then
                    .PostcodeTextBox.Value = RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.Postcode)
                End If

                If .ClientID IsNot Nothing Then
                    .TownTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.Town)
                End If

                If .ClientID Is Nothing AndAlso .MainAddressID IsNot Nothing Then
                    .TownTextBox.Value = RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.Town)
                End If

                Finally
                WFSV.IsSuppressEvents = False
                End Try
                ' Reached only when binding finished without an abort or exception, so the freshly
                ' bound screen starts out clean.
                Me.IsDirty = False
            End With

        End Sub

        Public Sub SetControlInitialValues()


        End Sub




        ''' <summary>
        ''' Reloads contacts for the current client and adds the row-state columns the grid uses. It
        ''' then overlays the rows that ContactGrid_Save left in ErrorData, so failed edits reappear
        ''' with their error text in place of the database values. Without a ClientID nothing is
        ''' loaded and the grid is hidden. ErrorData is cleared at the end, so each set of save
        ''' errors is shown once.
        ''' </summary>
        Public Sub Refresh_ContactGrid()
            With _cfg.Fields
                If .ClientID IsNot Nothing Then
                    ContactGrid_DATA.CacheItem = RENNONOR.DataLayer.Contact.Get(.ClientID)
                    If Not ContactGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ContactGrid_DATA.CacheItem)

                    ' The runtime permission is opened before the grid is filled; the design
                    ' permission chosen further down decides the final state when
                    ' ApplyPermissionType runs.
                    .ContactGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                    Dim _gridData As DataTable = ContactGrid_DATA.CacheItem.Data
                    With _gridData

                        ' The fetched table has none of these state columns. Adding them with
                        ' defaults gives every loaded row valid, not deleted, unchanged and no
                        ' error, which are the flags ContactGrid_Save later filters on.
                        .Columns.Add( New DataColumn(Fields.ContactGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) with {.DefaultValue = True })
                        .Columns.Add( New DataColumn(Fields.ContactGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) with {.DefaultValue = False })
                        .Columns.Add( New DataColumn(Fields.ContactGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) with {.DefaultValue = False })
                        .Columns.Add( New DataColumn(Fields.ContactGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) with {.DefaultValue = False })
                        .Columns.Add( New DataColumn(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) with {.DefaultValue = ""})

                        ' ErrorData has the same schema as the grid data because ContactGrid_Save
                        ' creates it with Data.Clone, which is why whole ItemArrays can be copied
                        ' across by position.
                        If _cfg.Fields.ContactGrid.ErrorData IsNot Nothing Then
                            Dim _rowErrors As New List(Of String)

                            For Each errorRow As DataRow In _cfg.Fields.ContactGrid.ErrorData.Rows

                                '******************************************************************************************************
                                'ensure scope of the 'IN' variable is for each loop
                                Dim _contactID As Integer? = errorRow.Field(Of Integer?)(Fields.ContactGrid_Columns.ContactID.ColumnName)

                                '******************************************************************************************************

                                If _contactID IsNot Nothing Then
                                    ' A row whose ContactID is null never matches, since a
                                    ' comparison with Nothing is not True.
                                    Dim matchingRows = (From row As DataRow In .Rows Where row.Field(Of Integer?)(Fields.ContactGrid_Columns.ContactID.ColumnName) = _contactID)

                                    ' Example: ErrorData holds contacts 5 and 9, but contact 9 is
                                    ' no longer in the reloaded data; row 5 is overwritten with
                                    ' its error copy and 9 becomes a message entry.
                                    If Not matchingRows.Any Then
                                        'If no row is found to accomodate the row validation error, then add the error message to the error messages pool so a message can be displayed to the user.
                                        _rowErrors.Add($"{Fields.ContactGrid_Columns.ContactID.ColumnName}: {_contactID}{vbCrLf & errorRow.Field(Of String)(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName)}")
                                    Else
                                        'Found a matching row so display the ValidationError
                                        .Rows(.Rows.IndexOf(matchingRows(0))).ItemArray = errorRow.ItemArray
                                    End If
                                Else
                                    'This is in case a row triggered a row level validation error during 'SaveNew' (Insert stored procedure). In this case the row will not have an ID and so was not included in the ' User Interface DataSource view & the grid visible. This is a new row so add the row to the DataSource view & the visible grid.
                                    Dim _newContactRow As DataRow = .NewRow
                                    ' A failed insert has no ContactID, so no loaded row can be
                                    ' replaced and the error row is added at the top. When there
                                    ' are several such rows, the last one processed ends up first.
                                    _newContactRow.ItemArray = errorRow.ItemArray
                                    .Rows.InsertAt(_newContactRow, 0)
                                End If

                            Next

                            'Display a warning message if some row errors could not be displayed on the grid
                            If _rowErrors.Count > 0 Then
                                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, _rowErrors.ToArray)}")
                            End If
                            ' Rows that were placed on the grid, matched or inserted, number the
                            ' ErrorData rows minus the unmatched ones. Example: 3 error rows with
                            ' 1 unmatched gives 3 > 1, so the error button column is shown and the
                            ' grid stays dirty for a retry; with 2 of 2 unmatched the column is
                            ' hidden and IsDirty is cleared.
                            If _cfg.Fields.ContactGrid.ErrorData.Rows.Count > _rowErrors.Count Then
                                Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
                            Else
                                Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                            End If
                            _cfg.Fields.ContactGrid.IsDirty = _cfg.Fields.ContactGrid.ErrorData.Rows.Count > _rowErrors.Count
                        Else
                            'Hide the error flag column and reset the IsDirty flag parameters
                            Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                            _cfg.Fields.ContactGrid.IsDirty = False
                        End If

                        'Reset the ErrorData property on the control to nothing so that we can detect if the DataSource has been changed or not in future.
                        _cfg.Fields.ContactGrid.ErrorData = Nothing

                        ' The merged table, with its state columns and error overlays, becomes the
                        ' grid's data.
                        _cfg.Fields.ContactGrid.RefreshGrid(_gridData)

                    End With

                    .ContactGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .ContactGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                End If
                ' Applies whichever design permission was chosen above, so a grid hidden for a new
                ' client appears once a ClientID exists and the grid is refreshed again.
                .ContactGrid.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        ''' <summary>
        ''' Works like Refresh_ContactGrid but for contact log rows matched on ContactLogID. The
        ''' load is also filtered by the current selection of ContactLog_ContactIDFilterComboBox,
        ''' whose list RefreshTabFilters_ContactLogTab fills.
        ''' </summary>
        Public Sub Refresh_ContactLogGrid()
            With _cfg.Fields
                If .ClientID IsNot Nothing Then
                    ContactLogGrid_DATA.CacheItem = RENNONOR.DataLayer.ContactLog.Get(.ClientID, .ContactLog_ContactIDFilterComboBox.SelectedValue)
                    If Not ContactLogGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ContactLogGrid_DATA.CacheItem)

                    .ContactLogGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                    Dim _gridData As DataTable = ContactLogGrid_DATA.CacheItem.Data
                    With _gridData

                        .Columns.Add( New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) with {.DefaultValue = True })
                        .Columns.Add( New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) with {.DefaultValue = False })
                        .Columns.Add( New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) with {.DefaultValue = False })
                        .Columns.Add( New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) with {.DefaultValue = False })
                        .Columns.Add( New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) with {.DefaultValue = ""})

                        ' Log error rows follow the same merge, count and visibility rules as the
                        ' contact grid.
                        If _cfg.Fields.ContactLogGrid.ErrorData IsNot Nothing Then
                            Dim _rowErrors As New List(Of String)

                            For Each errorRow As DataRow In _cfg.Fields.ContactLogGrid.ErrorData.Rows

                                '******************************************************************************************************
                                'ensure scope of the 'IN' variable is for each loop
                                Dim _contactLogID As Integer? = errorRow.Field(Of Integer?)(Fields.ContactLogGrid_Columns.ContactLogID.ColumnName)

                                '******************************************************************************************************

                                If _contactLogID IsNot Nothing Then
                                    Dim matchingRows = (From row As DataRow In .Rows Where row.Field(Of Integer?)(Fields.ContactLogGrid_Columns.ContactLogID.ColumnName) = _contactLogID)

                                    If Not matchingRows.Any Then
                                        'If no row is found to accomodate the row validation error, then add the error message to the error messages pool so a message can be displayed to the user.
                                        _rowErrors.Add($"{Fields.ContactLogGrid_Columns.ContactLogID.ColumnName}: {_contactLogID}{vbCrLf & errorRow.Field(Of String)(Fields.ContactLogGrid_Columns.COLUMN_ERRORTEXT.ColumnName)}")
                                    Else
                                        'Found a matching row so display the ValidationError
                                        .Rows(.Rows.IndexOf(matchingRows(0))).ItemArray = errorRow.ItemArray
                                    End If
                                Else
                                    'This is in case a row triggered a row level validation error during 'SaveNew' (Insert stored procedure). In this case the row will not have an ID and so was not included in the ' User Interface DataSource view & the grid visible. This is a new row so add the row to the DataSource view & the visible grid.
                                    Dim _newContactLogRow As DataRow = .NewRow
                                    _newContactLogRow.ItemArray = errorRow.ItemArray
                                    .Rows.InsertAt(_newContactLogRow, 0)
                                End If

                            Next

                            'Display a warning message if some row errors could not be displayed on the grid
                            If _rowErrors.Count > 0 Then
                                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, _rowErrors.ToArray)}")
                            End If
                            If _cfg.Fields.ContactLogGrid.ErrorData.Rows.Count > _rowErrors.Count Then
                                Fields.ContactLogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
                            Else
                                Fields.ContactLogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                            End If
                            _cfg.Fields.ContactLogGrid.IsDirty = _cfg.Fields.ContactLogGrid.ErrorData.Rows.Count > _rowErrors.Count
                        Else
                            'Hide the error flag column and reset the IsDirty flag parameters
                            Fields.ContactLogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                            _cfg.Fields.ContactLogGrid.IsDirty = False
                        End If

                        'Reset the ErrorData property on the control to nothing so that we can detect if the DataSource has been changed or not in future.
                        _cfg.Fields.ContactLogGrid.ErrorData = Nothing

                        _cfg.Fields.ContactLogGrid.RefreshGrid(_gridData)

                    End With

                    .ContactLogGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .ContactLogGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                End If
                .ContactLogGrid.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

#End Region

#Region "Tab Filters - Refresh and Validation"

        ''' <summary>
        ''' Fills the contact filter combo for the log tab with the current client's contacts.
        ''' Errors are not thrown to the caller: any exception marks the screen for abort, and the
        ''' Finally passes it to MainForm.ScreenCriticalError.
        ''' </summary>
        Public Sub RefreshTabFilters_ContactLogTab()
            Try

                With _cfg.Fields
                    TAB_CONTACTLOG_FILTER_DATA.ContactID_CACHEITEM = RENNONOR.DataLayer.Contact_SimpleList.Get(.ClientID)
                    If Not TAB_CONTACTLOG_FILTER_DATA.ContactID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_CONTACTLOG_FILTER_DATA.ContactID_CACHEITEM)
                    ' Events are suppressed only around Initialize, so filling the list does not
                    ' set off the combo's change handling.
                    WFSV.IsSuppressEvents = True
                    .ContactLog_ContactIDFilterComboBox.Initialize(TAB_CONTACTLOG_FILTER_DATA.ContactID_CACHEITEM.Data, Contact_SimpleList.Fields.ContactID, Contact_SimpleList.Fields.ContactShortName)
                    WFSV.IsSuppressEvents = False
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException carries its own details; any other exception is wrapped as
                ' ScreenUnhandledError with its message and stack trace.
                _cfg.SetAbortAndClose(ex)
            Catch x As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, x.Message, x.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Contains no filter checks and returns True.
        ''' </summary>
        Public Function ContactLogTabFilters_IsValid() As Boolean
            With _cfg.Fields


                Return True
            End With
        End Function

#End Region

#Region "Instance Properties - Setter Getter Routines"

        ''' <summary>
        ''' The subtitle follows the client name text box, so for a new record it stays Nothing
        ''' until a name is entered.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            Return _cfg.Fields.ClientNameTextBox.Value
        End Function

#End Region


#Region "Save/Delete Data Source Data"

        ''' <summary>
        ''' Gathers messages into a list shown in one box; nothing adds to the list here, so the
        ''' function returns True.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim PreSaveErrorMessageList As New List(Of String)

                If PreSaveErrorMessageList.Count > 0 Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, PreSaveErrorMessageList))
                End If
                Return PreSaveErrorMessageList.Count = 0
            End With
        End Function

        ''' <summary>
        ''' Sends the header values in one Client.Save call; the address goes only as MainAddressID,
        ''' not as the address text boxes. IsChecked.Value needs the checkbox to hold a value, which
        ''' RefreshControls gives it for both new and existing records.
        ''' </summary>
        Public Function Main_Save() As Boolean
            With _cfg.Fields

                Dim _result As ProcResult = RENNONOR.DataLayer.Client.Save(.AccountManagerUIDComboBox.SelectedValue, .AccountRefTextBox.Value, .ClientID, .ClientNameTextBox.Value, .ClientShortNameTextBox.Value, .ClientTypeIDComboBox.SelectedValue, .IsActiveCheckBox.IsChecked.Value, .MainAddressID, .MainFaxTextBox.Value, .MainPhoneTextBox.Value, .NotesTextBox.Value, .VATNoTextBox.Value)


                If Not _result.Success Then
                    ' Validation failures are only shown to the user; other failures are also
                    ' logged before the message.
                    If _result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(_result)
                    End If

                    'Note but don't throw the error as we have handled the error
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_result.UserErrorMessage)
                Else
                    ' For a new record this stores the key returned by the save, so the next
                    ' RefreshControls loads the saved client and the grids become available.
                    .ClientID = _result.ReturnValue

                    Me.IsDirty = False
                End If

                ' Copied whether or not the save worked, so the configuration reflects the latest
                ' attempt.
                _cfg.HasRowVersionValidation = _result.HasRowVersionValidation
                Return _result.Success

            End With
        End Function


        ''' <summary>
        ''' Saves each changed, non-deleted contact row one at a time, and a failure does not stop
        ''' the loop. Each failed row gets its error text and flag, and a copy goes into ErrorData
        ''' for Refresh_ContactGrid to overlay; ErrorData is cloned from the grid schema on the
        ''' first failure. Rows flagged deleted are not sent here. When the grid is not dirty no row
        ''' is sent and the result comes straight from IsSuccess.
        ''' </summary>
        Public Function ContactGrid_Save() As Boolean
            With _cfg.Fields

                If .ContactGrid.IsDirty Then
                    'Reset progress counters for grid
                    .ContactGrid.ResetCounts()

                    For Each changedRow As DataRow In .ContactGrid.Data.AsEnumerable.Where(Function(_changedRow As DataRow)
                                                                                                 Return _changedRow.Field(Of Nullable(Of Boolean))(Fields.ContactGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not _changedRow.Field(Of Nullable(Of Boolean))(Fields.ContactGrid_Columns.COLUMN_ISDELETED.ColumnName)
                                                                                             End Function).Select(Function(_changedRow As DataRow)
                                                                                                                          Return _changedRow
                                                                                                                      End Function)

                        ' GetValueOrDefault sends a null Boolean flag as False; all other fields
                        ' are passed through as they are, nulls included.
                        Dim _result As ProcResult = RENNONOR.DataLayer.Contact.Save(changedRow.Field(Of Nullable(Of Integer))(ZALRONOR.Common.DAL.Silos.Contact.Fields.AddressID), changedRow.Field(Of Nullable(Of Integer))(ZALRONOR.Common.DAL.Silos.Contact.Fields.ClientID), changedRow.Field(Of Nullable(Of Integer))(ZALRONOR.Common.DAL.Silos.Contact.Fields.ContactID), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Contact.Fields.Department), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Contact.Fields.EmailAddress), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Contact.Fields.FaxNo), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Contact.Fields.FirstName), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Contact.Fields.HomePhone), changedRow.Field(Of Nullable(Of Boolean))(ZALRONOR.Common.DAL.Silos.Contact.Fields.IsActive).GetValueOrDefault, changedRow.Field(Of Nullable(Of Boolean))(ZALRONOR.Common.DAL.Silos.Contact.Fields.IsKeyContact).GetValueOrDefault, changedRow.Field(Of Nullable(Of Boolean))(ZALRONOR.Common.DAL.Silos.Contact.Fields.IsPurchaseOrderContact).GetValueOrDefault, changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Contact.Fields.LastName), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Contact.Fields.MobilePhone), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Contact.Fields.Notes), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Contact.Fields.OfficePhone), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Contact.Fields.Position), changedRow.Field(Of Nullable(Of Integer))(ZALRONOR.Common.DAL.Silos.Contact.Fields.SupplierID), changedRow.Field(Of Nullable(Of Integer))(ZALRONOR.Common.DAL.Silos.Contact.Fields.TitleID))
                        If Not _result.Success Then
                            If _result.IsNotValidation Then
                                MainForm.LogScreenProcResultError(_result)
                            End If
                            ' The flag and text are set on the live row before ImportRow, so the
                            ' copy in ErrorData carries them too.
                            changedRow.SetField(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName, _result.UserErrorMessage)
                            changedRow.SetField(Fields.ContactGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .ContactGrid.ErrorData Is Nothing Then .ContactGrid.ErrorData = .ContactGrid.Data.Clone
                            .ContactGrid.ErrorData.ImportRow(changedRow)
                            .ContactGrid.ErrorCount += 1

                        Else
                            .ContactGrid.SuccessCount += 1
                        End If

                    Next

                End If
                Return .ContactGrid.IsSuccess
            End With
        End Function


        ''' <summary>
        ''' Deletes the client with the current ClientID and returns True only on success. On
        ''' failure the result is logged when it is not a validation error, and it is always shown
        ''' to the user.
        ''' </summary>
        Public Function Delete() As Boolean
            Dim result = RENNONOR.DataLayer.Client.Delete(_cfg.Fields.ClientID)
            If result.Success Then
                Return True
            Else
                If result.IsNotValidation Then
                    MainForm.LogScreenProcResultError(result)
                End If

                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
                Return False
            End If
        End Function


#End Region

    End Class
End Namespace
