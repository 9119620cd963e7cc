Imports System.ComponentModel
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos

Namespace Contact.Editor
''' <summary>
''' Moves contact data between the database and the editor's fields. It loads and refreshes the
''' screen, builds the subtitle, and saves and deletes the record, showing any error to the user.
''' </summary>
Public Class DataBinder
#Region " Members "

    ''' <summary>
    ''' Holds the screen's fields, spawn parameters and state flags shared with the screen.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " Properties "

    ' Indicates whether or not changes haven't been saved
    Public Property IsDirty As Boolean = False

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Starts clean; the screen becomes dirty only when the user changes a bound control.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)

        ' Local copy of configuration
        _cfg = configuration

        ' The form isn't dirty now.  It will become dirty as soon as the user
        ' makes a change to a control bound to the database.
        IsDirty = False

    End Sub

#End Region

#Region " LoadScreenData "

    ''' <summary>
    ''' Puts the contact row into SCREENDATA.CacheItem for RefreshControls to read. A new contact
    ''' has no row, so the cache item is cleared instead. A failed call or a result that isn't
    ''' exactly one row throws ScreenDataException, so the GetSingleValue reads that follow always
    ''' see a single row.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields

            ' Do we have a record for the screen's primary key?
            If Not .ContactID Is Nothing Then

                ' Load a DataTable of data from the database
                Dim contactData As CacheItem = RENNONOR.DataLayer.Contact.Get( _
                    Nothing, _
                    .ContactID, _
                    False, _
                    Nothing)

                ' Check that the call suceeded
                If Not contactData.Success Then
                    Throw New Common.Structures.ScreenDataException(contactData)
                End If

                ' Check that there is exactly one row returned
                If Not contactData.IsSingleRow Then
                    Throw New Common.Structures.ScreenDataException(contactData, True)
                End If

                ' Stored only after both checks pass.
                SCREENDATA.CacheItem = contactData

            Else

                ' Create the CacheItem data property but don't load any data into it
                SCREENDATA.CacheItem = Nothing

            End If

        End With

    End Sub

#End Region

#Region " RefreshControls "

    ' Called whenever the entire set of screen data has to be reloaded
    Public Sub RefreshControls()

        ' Everything assigned below is programmatic, so events are suppressed until the end and
        ' IsDirty is cleared last.
        With _cfg.Fields

            ' Suppress events
            WFSV.IsSuppressEvents = True
            Try

            ' On first initialisation every field is cleared before ContactID is taken from the
            ' spawn parameters. That spawn value decides the rest of the refresh: Nothing means a
            ' new contact, anything else means a record to load.
            If Not _cfg.IsInitialised Then
                ' Reset the control values if the screen is being initialised
                .AddressID = Nothing
                .ClientID = Nothing
                .ContactID = Nothing
                .ContactName = Nothing
                .SupplierID = Nothing
                .DepartmentTextBox.Value = Nothing
                .EmailAddressTextBox.Value = Nothing
                .FaxNoTextBox.Value = Nothing
                .FirstNameTextBox.Value = Nothing
                .HomePhoneTextBox.Value = Nothing
                .IsActiveCheckBox.IsChecked = False
                .IsKeyContactCheckBox.IsChecked = False
                .IsPurchaseOrderContactCheckBox.IsChecked = False
                .LastNameTextBox.Value = Nothing
                .MobilePhoneTextBox.Value = Nothing
                .NotesTextBox.Value = Nothing
                .OfficePhoneTextBox.Value = Nothing
                .PositionTextBox.Value = Nothing
                .TitleIDComboBox.SelectedValue = Nothing
                .ShortAddressTextBox.Value = Nothing
                .ContactID = _cfg.SpawnParameters.ContactID
            End If

            ' Fetch the latest set of screen data
            LoadScreenData()

            If _cfg.IsAbortAndClose Then

                ' If the screen is about to be closed, don't bother to update the controls
                Exit Sub

            End If

            ' If the record is being edited, assign actual values to the controls from the database
            If Not .ContactID Is Nothing Then .AddressID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Contact.Fields.ADDRESSID, True)
            If Not .ContactID Is Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Contact.Fields.CLIENTID, True)
            ' Spawn defaults apply only to a new contact on first initialisation. A later refresh
            ' of an unsaved contact keeps the client and supplier already held in the fields.
            If .ContactID Is Nothing Then If Not _cfg.IsInitialised Then .ClientID = _cfg.SpawnParameters.ClientID
            If Not .ContactID Is Nothing Then .ContactName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.CONTACTNAME, True)
            If Not .ContactID Is Nothing Then .SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Contact.Fields.SUPPLIERID, True)
            If .ContactID Is Nothing Then If Not _cfg.IsInitialised Then .SupplierID = _cfg.SpawnParameters.SupplierID
            If Not .ContactID Is Nothing Then .DepartmentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.DEPARTMENT, True)
            If Not .ContactID Is Nothing Then .EmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.EMAILADDRESS, True)
            If Not .ContactID Is Nothing Then .FaxNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.FAXNO, True)
            If Not .ContactID Is Nothing Then .FirstNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.FIRSTNAME, True)
            If Not .ContactID Is Nothing Then .HomePhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.HOMEPHONE, True)
            If Not .ContactID Is Nothing Then .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Contact.Fields.ISACTIVE, True)
            ' A new contact starts active and is neither a key contact nor a purchase order
            ' contact. A later refresh of an unsaved contact leaves the user's ticks as they are.
            If .ContactID Is Nothing Then If Not _cfg.IsInitialised Then .IsActiveCheckBox.IsChecked = True
            If Not .ContactID Is Nothing Then .IsKeyContactCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Contact.Fields.ISKEYCONTACT, True)
            If .ContactID Is Nothing Then If Not _cfg.IsInitialised Then .IsKeyContactCheckBox.IsChecked = False
            If Not .ContactID Is Nothing Then .IsPurchaseOrderContactCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Contact.Fields.ISPURCHASEORDERCONTACT, True)
            If .ContactID Is Nothing Then If Not _cfg.IsInitialised Then .IsPurchaseOrderContactCheckBox.IsChecked = False
            If Not .ContactID Is Nothing Then .LastNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.LASTNAME, True)
            If Not .ContactID Is Nothing Then .MobilePhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.MOBILEPHONE, True)
            If Not .ContactID Is Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.NOTES, True)
            If Not .ContactID Is Nothing Then .OfficePhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.OFFICEPHONE, True)
            If Not .ContactID Is Nothing Then .PositionTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.POSITION, True)

            ' Load the Title data for the Title combobox
            SCREENDATA.TitleIDComboBox_CACHEITEM = RENNONOR.DataLayer.Title.Get(.ContactID Is Nothing)
            ' A failed title load stops the refresh the same way a failed contact load does.
            If Not SCREENDATA.TitleIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.TitleIDComboBox_CACHEITEM)
            ' The combobox must be filled with the title rows before SelectedValue is set below,
            ' or the contact's title has nothing to match against.
            .TitleIDComboBox.Initialize(SCREENDATA.TitleIDComboBox_CACHEITEM.Data, _
                                        Silos.Title.Fields.TITLEID, _
                                        Silos.Title.Fields.TITLENAME)
            If Not .ContactID Is Nothing Then .TitleIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Contact.Fields.TITLEID, True)
            If Not .ContactID Is Nothing Then .ShortAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.SHORTADDRESS, True)
            ' A new contact has no row to read the short address from, so it is looked up through
            ' whatever AddressID the fields currently hold.
            If .ContactID Is Nothing Then If Not .AddressID Is Nothing Then .ShortAddressTextBox.Value = RENNONOR.DataLayer.Address.Get(.AddressID).GetSingleValue(Of String)(Silos.Address.Fields.SHORTADDRESS, True)

            Finally
            ' Restore events
            WFSV.IsSuppressEvents = False
            End Try

            ' Don't let the screen appear to be dirty since it has just been refreshed
            IsDirty = False

        End With

    End Sub

#End Region

#Region " SetControlInitialValues "

    ' Called by each control when it loads in order to set UI settings, etc.
    Public Sub SetControlInitialValues()

    End Sub

#End Region

#Region " GetScreenSubTitle "

    ' This function generates the small string appended to the screen's Text property
    Public Function GetScreenSubTitle() As String

        ' If there's no ContactName then return nothing
        Return _cfg.Fields.ContactName

    End Function

#End Region

#Region " Main_PreSave "

    ' Called before the screen's save method.  Return True unless there's a reason 
    ' not to save (missing values, etc).
    Public Function Main_PreSave() As Boolean

        With _cfg.Fields

            ' Check for missing values.  Add a message to the list for each missing value.
            Dim messagesMissing As New List(Of String)

            ' Show the message list if it isn't empty
            If messagesMissing.Count > 0 Then _
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, messagesMissing))

            ' Return true if there are no other error messages
            Return (messagesMissing.Count = 0)

        End With

    End Function

#End Region

#Region " Main_Save "

    ''' <summary>
    ''' Saves the current field values as one call. On success the returned key becomes ContactID,
    ''' so the screen refers to the saved record from then on.
    ''' </summary>
    Public Function Main_Save() As Boolean

        With _cfg.Fields

            ' Save data to the database
            Dim result = RENNONOR.DataLayer.Contact.Save( _
                .AddressID, _
                .ClientID, _
                .ContactID, _
                .DepartmentTextBox.Value, _
                .EmailAddressTextBox.Value, _
                .FaxNoTextBox.Value, _
                .FirstNameTextBox.Value, _
                .HomePhoneTextBox.Value, _
                .IsActiveCheckBox.IsChecked, _
                .IsKeyContactCheckBox.IsChecked, _
                .IsPurchaseOrderContactCheckBox.IsChecked, _
                .LastNameTextBox.Value, _
                .MobilePhoneTextBox.Value, _
                .NotesTextBox.Value, _
                .OfficePhoneTextBox.Value, _
                .PositionTextBox.Value, _
                .SupplierID, _
                .TitleIDComboBox.SelectedValue)

            ' Alert the user if the Save method failed
            If result.Success Then

                ' Set the new screen primary key value
                .ContactID = result.ReturnValue

                ' Don't let the screen appear to be dirty when it's just been saved
                IsDirty = False

            Else

                ' Write to log files
                If result.IsNotValidation Then _
                    MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Contact\Contact.Editor\DataBinder.vb", "Main_Save")

                ' Alert the user
                MessageBoxHelper.ShowOK(result.UserErrorMessage)

            End If

            ' Tell the screen whether or not there were row version validation failures
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation

            ' The row version flag is set on both success and failure, before this result is
            ' returned.
            Return (result.Success)

        End With

    End Function

#End Region

#Region " Delete "

    ' Delete the Contact record with the screen's primary key value.
    Public Function Delete() As Boolean

        ' Call the Delete() method in the controller
        Dim deleteResult As ProcResult = RENNONOR.DataLayer.Contact.Delete(_cfg.Fields.ContactID)

        ' Catch any error messages
        If deleteResult.Success Then

            Return True

        Else

            ' Write to log files
            If deleteResult.IsNotValidation Then _
                MainForm.LogScreenProcResultError(deleteResult, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Contact\Contact.Editor\DataBinder.vb", "Delete")

            ' Alert user
            MessageBoxHelper.ShowOK(deleteResult.UserErrorMessage)

            ' Returning False after the user has been told lets the caller keep the screen open.
            Return False

        End If

    End Function

#End Region

End Class
End Namespace
