Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace Supplier.Details

  Public Class DataBinder

    ''' <summary> Configuration object for the screen </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary> Flag, accessible from other classes, that is set when the screen is initialised.
    ''' If set to FALSE then the 'OK', 'Delete' and 'Undo Changes' buttons will be disabled.
    ''' Set to TRUE when any datafields are altered by the user during 'runtime'. 
    ''' </summary>
    Public Property IsDirty As Boolean

    ''' <summary> Constructor, requires the configuration object </summary>
    Public Sub New(configuration As Configuration)

      ' The IsDirty flag starts as FALSE
      IsDirty = False

      _cfg = configuration

      ' always ensure the final code of your class constructor sets the 'IsDirty' flag to
      ' FALSE, because some controls automatically become 'dirtied' during the load procedure.
      IsDirty = False

    End Sub

#Region "RefreshControls"

    ''' <summary> This procedure is called when the screen first loads, and when the user clicks
    ''' "undo changes"
    ''' </summary>
    Private Sub LoadScreenData()

      With _cfg.Fields

        ' you only want to load the details data if an ID is specified!

        If .SupplierID.HasValue Then
          Dim cacheItem As ZALRONOR.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.Supplier.Get(.SupplierID)
          ' The record must load successfully and as exactly one row; anything else stops the
          ' screen with a ScreenDataException.
          If Not cacheItem.Success Then _
            Throw New ZALRONOR.Common.Structures.ScreenDataException(cacheItem)
          If Not cacheItem.IsSingleRow Then _
            Throw New ZALRONOR.Common.Structures.ScreenDataException(cacheItem, True)

          ' OPTIONAL:
          If Not cacheItem.Data.Rows(0).Field(Of Integer?)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.SUPPLIERID).HasValue Then _
            Throw New ZALRONOR.Common.Structures.ScreenDataException("An error occurred filtering results for " &
                                        "'ContactLog_ContactIDFilterComboBox': 'SupplierID' is NULL",
                                        True, ParameterText:=cacheItem.ParameterText)

          ' For a new supplier the cache item is Nothing, so every read of SCREENDATA.CacheItem in
          ' RefreshControls is guarded by SupplierID.HasValue.
          SCREENDATA.CacheItem = cacheItem

        Else
          SCREENDATA.CacheItem = Nothing
        End If

      End With

    End Sub

    ''' <summary> Load the screen data and populate all the controls with values. This routine is also
    ''' called whenever the user clicks 'UNDO CHANGES' on the screen. Finally, IsDirty is set to
    ''' false at the end of this routine. </summary>
    Public Sub RefreshControls()

      With _cfg.Fields

        ' SUPPRESS EVENTS
        ' Ensure that no events fire inside here. It is also vital that NO CALLS OF ANY KIND
        ' are made to the server while we initialise the screen!
        WFSV.IsSuppressEvents = True
        Try

        ' On first load every field is cleared and SupplierID comes from the spawn parameters. On
        ' later calls, such as undo, this is skipped and the current SupplierID is kept, so after
        ' a new supplier has been saved, undo reloads the saved record instead of clearing the
        ' form.
        If Not _cfg.IsInitialised Then
          .MainAddressID = Nothing
          .SupplierID = Nothing
          .IsActiveCheckBox.IsChecked = False
          .KeyContactEmailTextBox.Value = Nothing
          .KeyContactNameTextBox.Value = Nothing
          .KeyContactPhoneTextBox.Value = Nothing
          .MainFaxTextBox.Value = Nothing
          .MainPhoneTextBox.Value = Nothing
          .NotesTextBox.Value = Nothing
          .SageAccountRefTextBox.Value = Nothing
          .SupplierNameTextBox.Value = Nothing
          .SupplierTypeIDComboBox.SelectedValue = Nothing
          .VATNoTextBox.Value = Nothing
          .Address1TextBox.Value = Nothing
          .Address2TextBox.Value = Nothing
          .Address3TextBox.Value = Nothing
          .CountyTextBox.Value = Nothing
          .PostcodeTextBox.Value = Nothing
          .TownTextBox.Value = Nothing

          ' for all detail form copy fields, we just re-initialise the empty form data 
          ' with the values we copied from form values in AUTOSCREEN.VB
          .SupplierID = _cfg.SpawnParameters.SupplierID

        End If

        ' Load the data for the screen from the database tables
        LoadScreenData()

        ' If you need to abort and close the screen (like the user is no longer permitted to view
        ' the data in this screen) then this is your check point, immediately after LoadScreenData()
        If _cfg.IsAbortAndClose Then
          Exit Sub
        End If

        ' --------------- DATAFIELD CONTROLS ----------------

        If .SupplierID.HasValue Then .MainAddressID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.MAINADDRESSID, True)

        If .SupplierID.HasValue Then .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.ISACTIVE, True)

        If Not .SupplierID.HasValue Then
          ' A new supplier starts active only on first load; on later refreshes of an unsaved
          ' supplier the checkbox keeps its current value.
          If Not _cfg.IsInitialised Then .IsActiveCheckBox.IsChecked = True
        End If

        If .SupplierID.HasValue Then .KeyContactEmailTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.KEYCONTACTEMAIL, True)

        If .SupplierID.HasValue Then .KeyContactNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.KEYCONTACTNAME, True)

        If .SupplierID.HasValue Then .KeyContactPhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.KEYCONTACTPHONE, True)

        If .SupplierID.HasValue Then .MainFaxTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.MAINFAX, True)

        If .SupplierID.HasValue Then .MainPhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.MAINPHONE, True)

        If .SupplierID.HasValue Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.NOTES, True)

        If .SupplierID.HasValue Then .SageAccountRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.SAGEACCOUNTREF, True)

        If .SupplierID.HasValue Then .SupplierNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.SUPPLIERNAME, True)

        ' ---------------------------------------------------------------------
        ' SupplierTypeIDComboBox TABLE: SupplierType
        ' ---------------------------------------------------------------------

        SCREENDATA.SupplierTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.SupplierType.Get(Not .SupplierID.HasValue)

        If Not SCREENDATA.SupplierTypeIDComboBox_CACHEITEM.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(SCREENDATA.SupplierTypeIDComboBox_CACHEITEM)

        .SupplierTypeIDComboBox.Initialize(SCREENDATA.SupplierTypeIDComboBox_CACHEITEM.Data,
            ZALRONOR.Common.DAL.Silos.SupplierType.Fields.SUPPLIERTYPEID, ZALRONOR.Common.DAL.Silos.SupplierType.Fields.SUPPLIERTYPENAME)

        ' Set after Initialize so the list of supplier types is in place before the stored type is
        ' selected.
        If .SupplierID.HasValue Then .SupplierTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.SUPPLIERTYPEID, True)

        If .SupplierID.HasValue Then .VATNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.VATNO, True)

        ' --------------- ADDRESS SECTION FILL ----------------

        If .SupplierID.HasValue Then .Address1TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.ADDRESS1, True)
        If Not .SupplierID.HasValue Then
          ' Runs only for an unsaved supplier that already has a MainAddressID; each address field
          ' makes its own Address.Get call for the same ID.
          If .MainAddressID.HasValue Then .Address1TextBox.Value = _
            RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.ADDRESS1, True)
        End If

        If .SupplierID.HasValue Then .Address2TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.ADDRESS2, True)
        If Not .SupplierID.HasValue Then
          If .MainAddressID.HasValue Then .Address2TextBox.Value = _
            RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.ADDRESS2, True)
        End If

        If .SupplierID.HasValue Then .Address3TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.ADDRESS3, True)
        If Not .SupplierID.HasValue Then
          If .MainAddressID.HasValue Then .Address3TextBox.Value = _
            RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.ADDRESS3, True)
        End If

        If .SupplierID.HasValue Then .CountyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.COUNTY, True)
        If Not .SupplierID.HasValue Then
          If .MainAddressID.HasValue Then .CountyTextBox.Value = _
            RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.COUNTY, True)
        End If

        If .SupplierID.HasValue Then .PostcodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.POSTCODE, True)
        If Not .SupplierID.HasValue Then
          If .MainAddressID.HasValue Then .PostcodeTextBox.Value = _
            RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.POSTCODE, True)
        End If

        If .SupplierID.HasValue Then .TownTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.TOWN, True)
        If Not .SupplierID.HasValue Then
          If .MainAddressID.HasValue Then .TownTextBox.Value = _
            RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.TOWN, True)
        End If


        Finally
        ' UNSUPPRESS EVENTS
        ' Reset the WFSV.IsSuppressEvents flag to FALSE. If you left it as TRUE then no event
        ' handling would take place on the screen which would be very bad!
        WFSV.IsSuppressEvents = False
        End Try

        ' Set the 'IsDirty' flag to FALSE. If the user then changes any datafields/controls in 
        ' the screen, the IsDirty flag will be set to TRUE.
        IsDirty = False

      End With

    End Sub

    ''' <summary> Sets the initial values to be assigned to any controls which are added when the user
    ''' presses the '+' button of the grid row
    ''' </summary>
    Public Sub SetControlInitialValues()

    End Sub

#Region "RefreshControls - FOR EACH GRID [x]"

    ''' <summary> Refreshes the data in the ContactGrid grid </summary>
    Public Sub Refresh_ContactGrid()

      With _cfg.Fields

        ' Both grids load only for a saved supplier, since their data is fetched by SupplierID;
        ' for a new supplier the grid's design permission is set to None.
        If .SupplierID.HasValue Then

          ' You will need to alter the preset '[ControlName]_DATA' cacheitem to true 
          ' The AutoScreen designer will have automatically created a property called:
          ' SCREENDATA.[ControlName]_CacheItem. Any optional parameters from this proc will be 
          ' defaulted to accept all records. You should set these values in here if you know what
          ' you are doing.
          ContactGrid_DATA.CacheItem = RENNONOR.DataLayer.Contact.Get(
    Nothing, Nothing, , .SupplierID
          )
          If Not ContactGrid_DATA.CacheItem.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(ContactGrid_DATA.CacheItem)


          ' COLUMN PERMISSIONS
          .ContactGrid.ControlPermissions.RuntimePermissionType = PermissionType.Edit

          ' ADD ANY ADDITIONAL COLUMNS
          ' to the data for processing (such as changed flags and error flags/text)
          Dim gridData As DataTable = ContactGrid_DATA.CacheItem.Data
          ' These five columns are not in the loaded data. Their defaults mark a row as valid,
          ' unchanged, not deleted and error-free, and rows added later get the same starting
          ' values.
          gridData.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) _
          With {.DefaultValue = True})
          gridData.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) _
          With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) _
          With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) _
          With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) _
          With {.DefaultValue = ""})


          ' Grid Error Handling - Add back any error rows that could not be applied to the grid
          ' as the corresponding rows no longer exist in the newly filtered grid
          If .ContactGrid.ErrorData IsNot Nothing Then
            Dim missingRowCaptions = New List(Of String)
            For Each errorRow As DataRow In .ContactGrid.ErrorData.Rows

              Dim ContactID As Integer? = errorRow.Field(Of Integer?)(Fields.ContactGrid_Columns.ContactID.ColumnName)
              If ContactID.HasValue Then

                ' A row whose ContactID is Nothing never matches, because the nullable comparison
                ' gives Nothing and the Where treats that as false.
                Dim matchingRows = From row As DataRow In gridData.Rows Where row.Field(Of Integer?)(Fields.ContactGrid_Columns.ContactID.ColumnName) = ContactID Select row
                If matchingRows.Any() Then
                  ' Copies the whole failed row, with the user's unsaved edits and its error flag
                  ' and text, over the freshly loaded row. ErrorData must have the same columns in
                  ' the same order as gridData. It does because ErrorData is cloned from the grid
                  ' data built here, so the five extra columns below must still be added before
                  ' this merge and in this order. Only the first row with a matching ContactID is
                  ' replaced.
                  gridData.Rows(gridData.Rows.IndexOf(matchingRows(0))).ItemArray = errorRow.ItemArray
                Else
                  ' One caption per failed row that is no longer in the reloaded data, for example
                  ' "ContactID: 42" with the error text on the next line.
                  missingRowCaptions.Add(String.Format("{0}: {1}{2}", Fields.ContactGrid_Columns.ContactID.ColumnName, ContactID, vbNewLine & errorRow.Field(Of String)(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                End If
              Else

                Dim newRow As DataRow = gridData.NewRow
                newRow.ItemArray = errorRow.ItemArray
                ' An error row with no ContactID has no loaded row to replace, so it is put back
                ' at the top. Each one goes in at index 0, so several of them come out in reverse
                ' order: error rows A then B show as B above A.
                gridData.Rows.InsertAt(newRow, 0)

              End If
            Next

            If missingRowCaptions.Count > 0 Then
              MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, missingRowCaptions.ToArray())), False)
            End If


            ' The error button column is shown read-only only when at least one error row was
            ' placed back on the grid. With 3 error rows of which 3 are missing it stays hidden;
            ' with 3 rows and 1 missing it is shown.
            If .ContactGrid.ErrorData.Rows.Count > missingRowCaptions.Count Then
              Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
            Else
              Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
            End If
            ' Keeps the grid dirty so the rows put back with errors are sent again on the next
            ' save.
            .ContactGrid.IsDirty = .ContactGrid.ErrorData.Rows.Count > missingRowCaptions.Count
          Else
            Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
            .ContactGrid.IsDirty = False
          End If
          ' Cleared once merged so the same errors are not merged again on the next refresh; the
          ' next failed save builds a new ErrorData.
          .ContactGrid.ErrorData = Nothing

          .ContactGrid.RefreshGrid(gridData, Nothing)

          ' put this back to default about where it started
          .ContactGrid.ControlPermissions.DesignPermissionType = PermissionType.Edit
        Else

          .ContactGrid.ControlPermissions.DesignPermissionType = PermissionType.None

        End If ' if parentID tests

        ' apply and refresh any permissions
        .ContactGrid.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    ''' <summary> Refreshes the data in the ContactLogGrid grid </summary>
    Public Sub Refresh_ContactLogGrid()

      With _cfg.Fields

        ' Same steps as Refresh_ContactGrid, keyed on ContactLogID; the value selected in
        ' ContactLog_ContactIDFilterComboBox is also passed as a filter.
        If .SupplierID.HasValue Then

          ' You will need to alter the preset '[ControlName]_DATA' cacheitem to true 
          ' The AutoScreen designer will have automatically created a property called:
          ' SCREENDATA.[ControlName]_CacheItem. Any optional parameters from this proc will be 
          ' defaulted to accept all records. You should set these values in here if you know what
          ' you are doing.
          ContactLogGrid_DATA.CacheItem = RENNONOR.DataLayer.ContactLog.Get(
    Nothing, .ContactLog_ContactIDFilterComboBox.SelectedValue, Nothing, .SupplierID
          )
          If Not ContactLogGrid_DATA.CacheItem.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(ContactLogGrid_DATA.CacheItem)


          ' COLUMN PERMISSIONS
          .ContactLogGrid.ControlPermissions.RuntimePermissionType = PermissionType.Edit

          ' ADD ANY ADDITIONAL COLUMNS
          ' to the data for processing (such as changed flags and error flags/text)
          Dim gridData As DataTable = ContactLogGrid_DATA.CacheItem.Data
          gridData.Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) _
          With {.DefaultValue = True})
          gridData.Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) _
          With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) _
          With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) _
          With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) _
          With {.DefaultValue = ""})


          ' Grid Error Handling - Add back any error rows that could not be applied to the grid
          ' as the corresponding rows no longer exist in the newly filtered grid
          If .ContactLogGrid.ErrorData IsNot Nothing Then
            Dim missingRowCaptions = New List(Of String)
            For Each errorRow As DataRow In .ContactLogGrid.ErrorData.Rows

              Dim ContactLogID As Integer? = errorRow.Field(Of Integer?)(Fields.ContactLogGrid_Columns.ContactLogID.ColumnName)
              If ContactLogID.HasValue Then

                Dim matchingRows = From row As DataRow In gridData.Rows Where row.Field(Of Integer?)(Fields.ContactLogGrid_Columns.ContactLogID.ColumnName) = ContactLogID Select row
                If matchingRows.Any() Then
                  gridData.Rows(gridData.Rows.IndexOf(matchingRows(0))).ItemArray = errorRow.ItemArray
                Else
                  missingRowCaptions.Add(String.Format("{0}: {1}{2}", Fields.ContactLogGrid_Columns.ContactLogID.ColumnName, ContactLogID, vbNewLine & errorRow.Field(Of String)(Fields.ContactLogGrid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                End If
              Else

                Dim newRow As DataRow = gridData.NewRow
                newRow.ItemArray = errorRow.ItemArray
                gridData.Rows.InsertAt(newRow, 0)

              End If
            Next

            If missingRowCaptions.Count > 0 Then
              MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, missingRowCaptions.ToArray())), False)
            End If


            If .ContactLogGrid.ErrorData.Rows.Count > missingRowCaptions.Count Then
              Fields.ContactLogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
            Else
              Fields.ContactLogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
            End If
            .ContactLogGrid.IsDirty = .ContactLogGrid.ErrorData.Rows.Count > missingRowCaptions.Count
          Else
            Fields.ContactLogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
            .ContactLogGrid.IsDirty = False
          End If
          .ContactLogGrid.ErrorData = Nothing

          .ContactLogGrid.RefreshGrid(gridData, Nothing)

          ' put this back to default about where it started
          .ContactLogGrid.ControlPermissions.DesignPermissionType = PermissionType.Edit
        Else

          .ContactLogGrid.ControlPermissions.DesignPermissionType = PermissionType.None

        End If ' if parentID tests

        ' apply and refresh any permissions
        .ContactLogGrid.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

#End Region

#End Region

#Region "RefreshTabFilters_ContactLogTab"

    ''' <summary> Refresh the combobox contents on this tab </summary>
    Public Sub RefreshTabFilters_ContactLogTab()

      Try

        With _cfg.Fields

          ' The filter list holds only the contacts of the current SupplierID at the time of this
          ' call.
          TAB_CONTACTLOG_FILTER_DATA.ContactID_CACHEITEM = RENNONOR.DataLayer.Contact_SimpleList.Get(,,, .SupplierID)
          If Not TAB_CONTACTLOG_FILTER_DATA.ContactID_CACHEITEM.Success Then _
            Throw New ZALRONOR.Common.Structures.ScreenDataException(TAB_CONTACTLOG_FILTER_DATA.ContactID_CACHEITEM)

          ' Suppress events when reloading a datalist or combobox or error will occur
          WFSV.IsSuppressEvents = True

          .ContactLog_ContactIDFilterComboBox.Initialize(
            TAB_CONTACTLOG_FILTER_DATA.ContactID_CACHEITEM.Data,
            Contact_SimpleList.Fields.CONTACTID, Contact_SimpleList.Fields.CONTACTSHORTNAME
          )

          WFSV.IsSuppressEvents = False

        End With

      Catch ex As ZALRONOR.Common.Structures.ScreenDataException
        ' Any failure while loading the filter list becomes an abort-and-close request instead of
        ' reaching the caller.
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        ' Runs whenever the abort flag is set, including when it was already set before this call.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
      End Try

    End Sub

    ''' <summary> Tests filters have been applied prior to allowing a refresh of grid data on the 
    ''' ContactLogTabFilters - It is up to you to define the conditions under which a grid refresh
    ''' may take place on your screen. 
    ''' <example>
    '''  Return CustomerID.HasValue
    ''' </example>
    ''' </summary>
    ''' <returns> TRUE if there is enough filter information to refresh the grids </returns>
    Public Function ContactLogTabFilters_IsValid() As Boolean

      With _cfg.Fields

        ' Always True, so the log grid refresh is never held back by the filter; whatever the
        ' filter holds is passed on as it stands.
        Return True

      End With

    End Function

#End Region

    ''' <summary> return the screen subtitle between the brackets next to the screen title on the screen header bar </summary>
    ''' <returns> the screen subtitle </returns>
    Public Function GetScreenSubTitle() As String

      ' Nothing for a new supplier until a name is entered.
      Return _cfg.Fields.SupplierNameTextBox.Value

    End Function


    ' MAIN FORM SAVE ROUTINES

#Region "1. Preprocesing Validation of Mandatory Fields"

    ''' <summary> Test there are no outstanding requirements for this screen's function - most
    ''' usually all mandatory fields must be populated else the user can not press OK </summary>
    Public Function Main_PreSave() As Boolean

      With _cfg.Fields

        Dim problems = New List(Of String)

        ' Anything added to the list of problems will be shown to the user in a messagebox.
        ' This is done immediately before you attempt to save the main screen form of this screen.

        ' finally, display any problems and return false
        If problems.Count > 0 Then

          MessageBoxHelper.ShowOK(String.Join(vbNewLine, problems), False)

        End If

        ' With no checks added, the list stays empty and this returns True.
        Return (problems.Count = 0)

      End With

    End Function

#End Region

#Region "2. Save Main Form"

    ''' <summary> SAVE Data on screen. On Autoscreen designer this is generally the main form (first
    ''' form) unless the form was set otherwise in the Autoscreen designer.
    ''' </summary>
    ''' <returns> False if the data did not save. If ValidationError and RowLocking prevented the
    ''' save. If the save was a success then returns </returns>
    Public Function Main_Save() As Boolean

      With _cfg.Fields

        Dim objResult As ZALRONOR.Common.DAL.Framework.ProcResult


        ' SAVE THE MAIN RECORD
        objResult = RENNONOR.DataLayer.Supplier.Save(.IsActiveCheckBox.IsChecked.Value,
        .MainAddressID, .MainFaxTextBox.Value, .MainPhoneTextBox.Value, .NotesTextBox.Value, .SageAccountRefTextBox.Value,
        .SupplierID, .SupplierNameTextBox.Value, .SupplierTypeIDComboBox.SelectedValue, .VATNoTextBox.Value)

        ' ERROR HANDLING
        ' After the proc call is complete, if not successful, throw a messagebox for the user.
        ' Dependent on the design, this may need to be changed. It should suit most screens 
        ' as they are. It is recommended that you retain the system for properly logging the details
        ' of the exception that occurred for debugging later.

        If objResult.Success Then

          ' if the save was a success then we need to reassign the returnvalue of the new ROW ID
          .SupplierID = objResult.ReturnValue

          ' We always set IsDirty flag back to False now as final SAVE process
          Me.IsDirty = False

        Else
          ' Only non-validation failures are logged; the user sees the message in both cases.
          If objResult.IsNotValidation Then MainForm.LogScreenProcResultError(objResult)

          ' on fail of any save operation (detail or otherwise) then show the user the error
          ' log the error internally if it was not a validation error and display to the user
          ' we need to throw an error dialogue to the user by some means. usually, for the main
          ' form save we show a MessageBoxHelper.Show as the main form is after all the reason
          ' for the screen to exist.
          MessageBoxHelper.ShowOK(objResult.UserErrorMessage, False)
        End If

        ' Setting the row locking flag like this saves us having to add it to every save action
        ' in autoscreen saving and deleting. The flag only exists on the configuration object and 
        ' is destroyed when the screen is closed!
        _cfg.HasRowVersionValidation = objResult.HasRowVersionValidation
        Return objResult.Success

      End With

    End Function

#End Region

#Region "3. Save Each Grid"


#Region "3. Save Each Grid [x]"

    ''' <summary> SAVE Grid ContactGrid </summary>
    ''' <returns> False if the grid did not save. If ValidationError and RowLocking prevented the
    ''' save. If the save was a success then returns </returns>
    Public Function ContactGrid_Save() As Boolean

      With _cfg.Fields

        ' If GRID IsDirty Then
        If .ContactGrid.IsDirty Then

          ' Use GRID.Data (datatable) as a source and do an insert or update proc call for every
          ' row which has changed.

          ' This looping routine should be the same as all the other grids - we add our call to the
          ' sprocs in the middle ONLY. Note that a messagebox is never used and the grid.errornotes
          ' is used to store the error.

          ' Reset the counters and begin the update or insert procs for the grid
          .ContactGrid.ResetCounts()

          ' Only rows flagged as changed and not flagged as deleted are sent; a Nothing flag
          ' counts as false. Rows flagged as deleted get no call here.
          For Each changedRow As DataRow In From row In .ContactGrid.Data
                                            Where row.Field(Of Boolean?)(Fields.ContactGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso
                                              Not row.Field(Of Boolean?)(Fields.ContactGrid_Columns.COLUMN_ISDELETED.ColumnName)
                                            Select row

            Dim objResult As ZALRONOR.Common.DAL.Framework.ProcResult

            ' GetValueOrDefault turns a Nothing in the three Boolean flags into False before they
            ' are sent.
            objResult = RENNONOR.DataLayer.Contact.Save(changedRow.Field(Of Integer?)(ZALRONOR.Common.DAL.Silos.Contact.Fields.ADDRESSID), changedRow.Field(Of Integer?)(ZALRONOR.Common.DAL.Silos.Contact.Fields.CLIENTID), changedRow.Field(Of Integer?)(ZALRONOR.Common.DAL.Silos.Contact.Fields.CONTACTID), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Contact.Fields.DEPARTMENT), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Contact.Fields.EMAILADDRESS), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Contact.Fields.FAXNO), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Contact.Fields.FIRSTNAME), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Contact.Fields.HOMEPHONE), changedRow.Field(Of Boolean?)(ZALRONOR.Common.DAL.Silos.Contact.Fields.ISACTIVE).GetValueOrDefault(), changedRow.Field(Of Boolean?)(ZALRONOR.Common.DAL.Silos.Contact.Fields.ISKEYCONTACT).GetValueOrDefault(), changedRow.Field(Of Boolean?)(ZALRONOR.Common.DAL.Silos.Contact.Fields.ISPURCHASEORDERCONTACT).GetValueOrDefault(), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Contact.Fields.LASTNAME), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Contact.Fields.MOBILEPHONE), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Contact.Fields.NOTES), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Contact.Fields.OFFICEPHONE), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Contact.Fields.POSITION), changedRow.Field(Of Integer?)(ZALRONOR.Common.DAL.Silos.Contact.Fields.SUPPLIERID), changedRow.Field(Of Integer?)(ZALRONOR.Common.DAL.Silos.Contact.Fields.TITLEID))

            If objResult.Success Then

              ' Success
              .ContactGrid.SuccessCount += 1

            Else

              ' Failure - note the error
              ' As the main form save was a success, the error is added to the cumulative
              ' error notes of the ERRORDATA table.
              If objResult.IsNotValidation Then MainForm.LogScreenProcResultError(objResult)

              ' The error text and flag are set on the grid row before it is copied, so both the
              ' grid row and its copy in ErrorData carry them.
              changedRow.SetField(Of String)(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName, objResult.UserErrorMessage)
              changedRow.SetField(Of Boolean)(Fields.ContactGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
              If .ContactGrid.ErrorData Is Nothing Then
                ' Clone copies only the column layout, not the rows, so ErrorData is created
                ' empty, once, on the first failed row.
                .ContactGrid.ErrorData = .ContactGrid.Data.Clone()
              End If
              ' ImportRow copies the row's current values, so later edits in the grid do not
              ' change the stored error copy.
              .ContactGrid.ErrorData.ImportRow(changedRow)
              .ContactGrid.ErrorCount += 1

            End If

          Next

        End If

        Return .ContactGrid.IsSuccess

      End With

    End Function


#End Region

#End Region

    ''' <summary> Delete the record from the database </summary>
    ''' <returns>TRUE if the save was a success</returns>
    Public Function Delete() As Boolean

      Dim objResult As ZALRONOR.Common.DAL.Framework.ProcResult

      ' DOUBLE CHECK DELETE RULES HERE
      objResult = RENNONOR.DataLayer.Supplier.Delete(_cfg.Fields.SupplierID)

      If objResult.Success Then

        ' Delete over (any action to take?)
        Return True

      Else

        If objResult.IsNotValidation Then MainForm.LogScreenProcResultError(objResult)

        MessageBoxHelper.ShowOK(objResult.UserErrorMessage, False)
        Return False

      End If

    End Function


  End Class

End Namespace
