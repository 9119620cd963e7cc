' Loads, checks and saves the data behind the quote copy editor screen. Every method works on the
' Fields object taken from the shared Configuration. RefreshControls first calls LoadScreenData,
' which caches the single source quote row when a QuoteID is set. It then fills each combo box
' from its own data list and selects the saved values from that cached row.
' SetControlInitialValues records the date that Main_PreSave later compares against, so a date
' left unchanged is not range-checked. Main_Save then runs the copy procedure, and IsDirty is
' cleared after a refresh and after a successful save.
Option Explicit On
Option Strict On
Option Infer Off

Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Containers.NavigationPanel
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.ListViews

Namespace QuoteCopy.Editor

  Public Class DataBinder

    ''' <summary>
    ''' Shared screen configuration: the Fields object, the initialised and abort flags, and the
    ''' spawn parameters are all read from here rather than copied.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

    ''' <summary>
    ''' Cleared by RefreshControls and by a successful Main_Save; nothing in this class sets it to
    ''' True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    '****************************************************************************************************************************************
    'DATA BINDING - START
    '****************************************************************************************************************************************

    Public Sub RefreshControls()

      Dim fields As Fields = _cfg.Fields

          ' Suppresses control events while values are set from code, so change handlers do not
          ' react to loading.
          WFSV.IsSuppressEvents = True
          ' Try/Finally turns event handling back on even when a list load throws
          ' ScreenDataException, so a failed refresh cannot leave change events switched off.
          Try

      'Ensure selections are cleared if this is a first pass initialisation (not a refresh). By default the controls retain their values until changed.

      If Not _cfg.IsInitialised Then
                ' On the first pass all state and selections are wiped, then QuoteID is taken from
                ' the spawn parameters, so the screen starts from the quote it was opened for.
                fields.QuoteID = Nothing
                fields.IsNewQuoteNo = False
                fields.NewQuoteID = Nothing
                        fields.ClientIDComboBox.SelectedValue = Nothing
                        fields.QuoteByUIDComboBox.SelectedValue = Nothing
                        fields.QuoteDateDatePicker.Value = Nothing
                        fields.ClientContactIDComboBox.SelectedValue = Nothing

                'Ensure the navigation selection is set
        fields.QuoteID = _cfg.SpawnParameters.QuoteID
      End If

      ' Must run before the lists are filled, because the selections below read the cached quote
      ' row it stores; it throws when that quote is not returned as exactly one row.
      LoadScreenData()

      ' On abort, the lists are never filled.
      If _cfg.IsAbortAndClose Then
        Exit Sub
      End If

      'Apply new cache data and reinitialise controls

      If fields.QuoteID IsNot Nothing Then If Not _cfg.IsInitialised Then fields.IsNewQuoteNo = True
      ' With the line above, the first pass sets IsNewQuoteNo to True whether or not a source
      ' quote is set; on a refresh the flag keeps its value.
      If fields.QuoteID Is Nothing Then If Not _cfg.IsInitialised Then fields.IsNewQuoteNo = True

                'Initialise ClientIDComboBox with all data rows.
                SCREENDATA.ClientIDComboBox_CACHEITEM = RENNONOR.DataLayer.Client_SimpleList.Get(Not fields.QuoteID.HasValue)
        ' Each list follows the same steps: fetch, throw ScreenDataException on failure, bind the
        ' ID and display columns, then select the saved value when a source quote is loaded.
        If Not SCREENDATA.ClientIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ClientIDComboBox_CACHEITEM)
        fields.ClientIDComboBox.Initialize(SCREENDATA.ClientIDComboBox_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)
                ' The selection comes from the cached quote row; with no QuoteID the combo keeps
                ' what it held, which the first pass cleared.
                If fields.QuoteID IsNot Nothing Then fields.ClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Quote_Editor.Fields.CLIENTID)
                'Initialise QuoteByUIDComboBox with all data rows.
                SCREENDATA.QuoteByUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_List.Get(Nothing, True, True, Nothing, False, False)
        If Not SCREENDATA.QuoteByUIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.QuoteByUIDComboBox_CACHEITEM)
        fields.QuoteByUIDComboBox.Initialize(SCREENDATA.QuoteByUIDComboBox_CACHEITEM.Data, DBUser_List.Fields.DBUSERID, DBUser_List.Fields.DISPLAYNAME)
                If fields.QuoteID IsNot Nothing Then fields.QuoteByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Quote_Editor.Fields.QUOTEBYUID)
                'Default QuoteDateDatePicker to now on first initialisation.
                    If fields.QuoteID IsNot Nothing Then If Not _cfg.IsInitialised Then fields.QuoteDateDatePicker.Value = RENNONOR.SysDate
                    ' Only the first pass sets the date to the system date; on a refresh the
                    ' picker keeps the user's choice.
                    If fields.QuoteID Is Nothing Then If Not _cfg.IsInitialised Then fields.QuoteDateDatePicker.Value = RENNONOR.SysDate

                        ' Contacts depend on the chosen client, so the list is loaded and enabled
                        ' only once a client is selected; for example, client 12 loads the
                        ' contacts of client 12. With no client, the combo is disabled and its
                        ' list is not reloaded.
                        If fields.ClientIDComboBox.SelectedValue IsNot Nothing Then
                            fields.ClientContactIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                            'Initialise ClientContactIDComboBox with cfg specific data rows as based on the assigned database filter parameters.
                            SCREENDATA.ClientContactIDComboBox_CACHEITEM = RENNONOR.DataLayer.Contact_SimpleList.Get(fields.ClientIDComboBox.SelectedValue, Nothing, Not fields.QuoteID IsNot Nothing)
                            If Not SCREENDATA.ClientContactIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ClientContactIDComboBox_CACHEITEM)
                            fields.ClientContactIDComboBox.Initialize(SCREENDATA.ClientContactIDComboBox_CACHEITEM.Data, Contact_SimpleList.Fields.CONTACTID, Contact_SimpleList.Fields.CONTACTSHORTNAME)
                        Else
                            fields.ClientContactIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                        End If
                                ' Sits outside the client check, so with a source quote the saved
                                ' contact is assigned even when the contact combo is disabled.
                                If fields.QuoteID IsNot Nothing Then fields.ClientContactIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Quote_Editor.Fields.CLIENTCONTACTID)

                Finally
                WFSV.IsSuppressEvents = False
                End Try

      ' Values set by code while loading do not count as user edits.
      IsDirty = False

    End Sub

    ''' <summary>
    ''' Records the shown date as the baseline for Main_PreSave; only the date picker gets one.
    ''' </summary>
    Public Sub SetControlInitialValues()
      Dim fields As Fields = _cfg.Fields
            fields.QuoteDateDatePicker.InitialValue = fields.QuoteDateDatePicker.Value
    End Sub

'****************************************************************************************************************************************
'DATA SAVE - START
'****************************************************************************************************************************************

    Function Main_PreSave() As Boolean

      Dim fields As Fields = _cfg.Fields
            Dim errors As New List(Of String)
        ' A range check applies only to a date that is set and differs from its recorded initial
        ' value. With MinValue 01/01/2000, a changed date of 15/06/1999 adds one error line, while
        ' an unchanged date passes.
        If fields.QuoteDateDatePicker.Value IsNot Nothing AndAlso Not fields.QuoteDateDatePicker.Value.Equals(fields.QuoteDateDatePicker.InitialValue) Then If fields.QuoteDateDatePicker.Value < fields.QuoteDateDatePicker.MinValue Then errors.Add(String.Format("* {0} is before the minimum date ({1:dd/MM/yyyy})", "New Quote Date", fields.QuoteDateDatePicker.MinValue))
        If fields.QuoteDateDatePicker.Value IsNot Nothing AndAlso Not fields.QuoteDateDatePicker.Value.Equals(fields.QuoteDateDatePicker.InitialValue) Then If fields.QuoteDateDatePicker.Value > fields.QuoteDateDatePicker.MaxValue Then errors.Add(String.Format("* {0} is after the maximum date ({1:dd/MM/yyyy})", "New Quote Date", fields.QuoteDateDatePicker.MaxValue))

      ' All errors are shown together in one message, one per line, and the function returns False
      ' if there were any.
      If errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors.ToArray), False)
      Main_PreSave = errors.Count = 0

    End Function

    Function Main_Save() As Boolean

      Dim fields As Fields = _cfg.Fields
      ' IsNewQuoteNo.Value needs the nullable flag to hold a value, which the first pass of
      ' RefreshControls gives it.
      Dim spResult As ProcResult = RENNONOR.DataLayer.Quote_Copy.Execute(clientContactID:=fields.ClientContactIDComboBox.SelectedValue, clientID:=fields.ClientIDComboBox.SelectedValue, isNewQuoteNo:=fields.IsNewQuoteNo.Value, newQuoteID:=fields.NewQuoteID, quoteByUID:=fields.QuoteByUIDComboBox.SelectedValue, quoteDate:=fields.QuoteDateDatePicker.Value, quoteID:=fields.QuoteID)

      If spResult.Success Then
        ' On success QuoteID takes the procedure's return value, so the next LoadScreenData
        ' fetches the row for that ID.
        fields.QuoteID = spResult.ReturnValue
        IsDirty = False
      Else
        ' Only non-validation failures are logged, but every failure shows the user message.
        If spResult.IsNotValidation Then MainForm.LogScreenProcResultError(spResult)
        MessageBoxHelper.ShowOK(spResult.UserErrorMessage)
      End If
      ' Copied after success and failure alike, so the configuration reflects the latest save
      ' attempt.
      _cfg.HasRowVersionValidation = spResult.HasRowVersionValidation
      Main_Save = spResult.Success

    End Function

'****************************************************************************************************************************************
'DATA SAVE - END
'****************************************************************************************************************************************

    Private Sub LoadScreenData()
      ' Stores the source quote row in SCREENDATA.CacheItem for RefreshControls to read; with no
      ' QuoteID the cache is cleared so no earlier row is reused.
      Dim fields As Fields = _cfg.Fields
            If fields.QuoteID IsNot Nothing Then
                Dim editorData As CacheItem = RENNONOR.DataLayer.Quote_Editor.Get(quoteID:=fields.QuoteID)
                If Not editorData.Success Then Throw New ScreenDataException(editorData)
                ' A result that is not exactly one row is rejected with the second argument True,
                ' which sets it apart from a failed fetch above.
                If Not editorData.IsSingleRow Then Throw New ScreenDataException(editorData, True)
                SCREENDATA.CacheItem = editorData
            Else
                SCREENDATA.CacheItem = Nothing
            End If
    End Sub

  End Class

End Namespace
