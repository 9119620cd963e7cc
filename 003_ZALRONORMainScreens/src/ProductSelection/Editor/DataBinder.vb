' Moves data between the data layer and the copy-product dialog's controls, and tracks whether
' anything was changed. RefreshControls loads the source product, fills the client and end client
' combo boxes and selects the product's current values. Main_Save runs the copy procedure and
' stores the returned id. IsDirty is set by the BusinessLogic change handlers and cleared here
' after each load and each successful save.
Imports RalnoRo
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures

Namespace ProductSelection.Editor

Public Class DataBinder

  Private ReadOnly _cfg As Configuration
  Public Property IsDirty As Boolean = False

  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration
    IsDirty = False
  End Sub

#Region "Main Business Class Screen Data"

  Private Sub LoadScreenData()
    With _cfg.Fields

      'LOAD MAIN DATA
      If .ProductID.HasValue Then
        Dim productCacheItem As CacheItem = RENNONOR.DataLayer.Product.Get(.ProductID)
        ' A failed fetch, or anything other than exactly one row, throws; Refresh's handler turns
        ' that into abort-and-close.
        If Not (productCacheItem.Success) Then Throw New ScreenDataException(productCacheItem)
        If Not (productCacheItem.IsSingleRow) Then Throw New ScreenDataException(productCacheItem, True)
        SCREENDATA.CacheItem = productCacheItem
      Else
        SCREENDATA.CacheItem = Nothing
      End If

    End With
  End Sub

#End Region

#Region "Control Refresh"

  Public Sub RefreshControls()
    With _cfg.Fields

      'RESET SCREEN CONTROLS
      WinForms.Settings.WFSV.IsSuppressEvents = True
      ' The Finally block re-enables events even if loading throws or returns early.
      Try
      ' Only a first load, or one after a save cleared IsInitialised, resets the fields and takes
      ' ProductID from the spawn parameters.
      If Not (_cfg.IsInitialised) Then
        'SCREEN LOAD DATA RESET
        .ProductID = Nothing
        .ClientIDComboBox.SelectedValue = Nothing
        .EndClientIDComboBox.SelectedValue = Nothing
        .NewProductNameTextBox.Value = Nothing

        'REQUERY
        .ProductID = _cfg.SpawnParameters.ProductID

      End If

      'LOAD SCREEN DATA
      LoadScreenData()
      If _cfg.IsAbortAndClose Then
        ' Returning here skips clearing IsDirty but still runs the Finally block.
        Return
      End If

      'FIELD NODES
      'START - ClientID Combo Box (*Initialize method - this loads the combobox list*)
      SCREENDATA.ClientIDComboBox_CACHEITEM = RENNONOR.DataLayer.Client_SimpleList.Get(Not (.ProductID.HasValue))
      ' The list is requested with Not ProductID.HasValue as its argument, and a failed fetch
      ' throws.
      If Not SCREENDATA.ClientIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ClientIDComboBox_CACHEITEM)

      .ClientIDComboBox.Initialize(SCREENDATA.ClientIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID, ZALRONOR.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)
      If .ProductID.HasValue Then
        ' For an existing product, the saved client is read from the single row that
        ' LoadScreenData guaranteed.
        .ClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Product.Fields.CLIENTID)
      End If
      'END - ClientID Combo Box

      'START - EndClientID Combo Box (Just SQL select statement instead of view.)
      SCREENDATA.EndClientIDComboBox_CACHEITEM = RENNONOR.DataLayer.EndClient.Get(Not (.ProductID.HasValue))

      If Not SCREENDATA.EndClientIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.EndClientIDComboBox_CACHEITEM)

      .EndClientIDComboBox.Initialize(SCREENDATA.EndClientIDComboBox_CACHEITEM.Data, Silos.EndClient.Fields.ENDCLIENTID, Silos.EndClient.Fields.ENDCLIENTNAME)
      If .ProductID.HasValue Then
        .EndClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Product.Fields.ENDCLIENTID)
      End If
      'END - EndClientID Combo Box

      Finally
      'ENABLE SCREEN EVENTS AND HANDLERS
      WinForms.Settings.WFSV.IsSuppressEvents = False
      End Try

      'RESET THE VALUES AND APPEARANCES
      IsDirty = False

    End With
  End Sub

  Public Sub SetControlInitialValues()
  End Sub

#End Region

#Region "Main Business Logic Save Helper Methods"

  ''' <summary>
  ''' Returns True only when no warnings were collected. Any warnings are shown together, one per
  ''' line, in a single message box.
  ''' </summary>
  Public Function Main_PreSave() As Boolean
    With _cfg.Fields

      'VALIDATION
      Dim warnings As New List(Of String)

      If warnings.Count > 0 Then
        WinForms.Helpers.MessageBoxHelper.ShowOK((String.Join(vbCrLf, warnings)))
      End If

      Return warnings.Count = 0

    End With
  End Function

  Public Function Main_Save() As Boolean
    'EXECUTE AND HANDLE RESULT SET
    With _cfg.Fields

      ' Passes Nothing as the third argument and the source ProductID last. On success ProductID
      ' becomes the procedure's return value, which MainSaveButton_Click hands to SpawnParameters
      ' for the reload.
      Dim procResult As ProcResult = RENNONOR.DataLayer.ProductSelection_Copy.Execute(.ClientIDComboBox.SelectedValue, .EndClientIDComboBox.SelectedValue, Nothing, CStr(.NewProductNameTextBox.Value), .ProductID)
      ' On failure, non-validation errors are logged, and every failure shows the user message.
      If procResult.Success Then
        'UPDATE CONTROLS IF REQUIRED AFTER SAVE
        .ProductID = procResult.ReturnValue

        IsDirty = False
      Else
        'SHOW MESSAGE
        If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, , "Main_Save")
        WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
      End If

      ' Copied whether or not the save succeeded.
      _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

      Return procResult.Success

    End With
  End Function

#End Region

End Class

End Namespace
