' Loads one current-stock row into the stock move editor and saves it back as a stock move.
' RefreshControls blanks the fields on first use and takes the row ID from the spawn parameters.
' It then has LoadScreenData put the row into the shared SCREENDATA.CacheItem, copies the row's
' columns into the Fields controls and fills the target location combo. Main_PreSave checks the
' quantity against its text box limits, and Main_Save runs the move procedure. On success,
' Main_Save replaces CurrentStockID with the procedure's return value.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Enums
Imports ZALRONOR.Common.Extensions
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Structures.Base
Imports Telerik.WinControls.Primitives
Imports RalnoRo.WinForms.Security

Namespace Stock_Move.Editor
Public Class DataBinder

  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Cleared by the constructor, by a completed RefreshControls and by a successful save; nothing
  ''' in this class sets it to True.
  ''' </summary>
  Property IsDirty() As Boolean = False


  Sub New(configuration As Configuration)
    _cfg = configuration
    Me.IsDirty = False
  End Sub


  ''' <summary>
  ''' Stores the fetched row in SCREENDATA.CacheItem and throws ScreenDataException when the call
  ''' fails or returns anything but exactly one row. With no ID the cache is set to Nothing instead.
  ''' </summary>
  Private Sub LoadScreenData()
    With _cfg.Fields
      If .CurrentStockID IsNot Nothing Then
        Dim serviceResult = RENNONOR.DataLayer.Movement_CurrentStock.Get(Nothing, .CurrentStockID, Nothing, Nothing, Nothing)
        If Not serviceResult.Success Then Throw New ScreenDataException(serviceResult, False)
        If Not serviceResult.IsSingleRow Then Throw New ScreenDataException(serviceResult, True)
        SCREENDATA.CacheItem = serviceResult
      Else
        SCREENDATA.CacheItem = Nothing
      End If
    End With
  End Sub

  ''' <summary>
  ''' Suppression is switched on before the Try and off in Finally, so it is restored even when a
  ''' data call throws or the abort path exits early.
  ''' </summary>
  Sub RefreshControls()

    'Triggers
    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

    'Initialise Controls (if required)
    With _cfg.Fields
      Try
      ' Only the first refresh blanks everything and reads the spawn parameters; later refreshes
      ' keep the current CurrentStockID, such as one set by Main_Save.
      If Not _cfg.IsInitialised Then
        .CurrentStockID = Nothing
        .LocationID = Nothing
        .ProductID = Nothing
        .ProductOptionID = Nothing
        .LocationNameTextBox.Value = Nothing
        .ProductNameTextBox.Value = Nothing
        .ProductOptionNameTextBox.Value = Nothing
        .StockLocationNameTextBox.Value = Nothing
        .StockQtyTextBox.Value = Nothing
        .ToStockLocationIDComboBox.SelectedValue = Nothing

        .CurrentStockID = _cfg.SpawnParameters.CurrentStockID
      End If

      'Load the ScreenData
      LoadScreenData()

      'Abort?
      If _cfg.IsAbortAndClose Then
        ' Finally still runs, but the combo load is skipped and IsDirty is left unchanged.
        Exit Sub
      End If

      'Set Control Values
      If .CurrentStockID IsNot Nothing Then .LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Movement_CurrentStock.Fields.LOCATIONID, True)
      ' Each column is copied only when a row was loaded; with no CurrentStockID the controls keep
      ' whatever values they already had.
      If .CurrentStockID IsNot Nothing Then .ProductID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Movement_CurrentStock.Fields.PRODUCTID, True)
      If .CurrentStockID IsNot Nothing Then .ProductOptionID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Movement_CurrentStock.Fields.PRODUCTOPTIONID, True)
      If .CurrentStockID IsNot Nothing Then .LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Movement_CurrentStock.Fields.LOCATIONNAME, True)
      If .CurrentStockID IsNot Nothing Then .ProductNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Movement_CurrentStock.Fields.PRODUCTNAME, True)
      If .CurrentStockID IsNot Nothing Then .ProductOptionNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Movement_CurrentStock.Fields.PRODUCTOPTIONNAME, True)
      If .CurrentStockID IsNot Nothing Then .StockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Movement_CurrentStock.Fields.STOCKLOCATIONNAME, True)
      If .CurrentStockID IsNot Nothing Then .StockQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Movement_CurrentStock.Fields.STOCKQTY, True)
      ' The location list is reloaded on every refresh, and its first argument is True exactly
      ' when no current stock row is loaded.
      Dim serviceResult_ToStockLocationIDComboBox = RENNONOR.DataLayer.StockLocation.Get((.CurrentStockID Is Nothing), Nothing)
      SCREENDATA.ToStockLocationIDComboBox_CACHEITEM = serviceResult_ToStockLocationIDComboBox
      If Not SCREENDATA.ToStockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ToStockLocationIDComboBox_CACHEITEM, False)
      .ToStockLocationIDComboBox.Initialize(SCREENDATA.ToStockLocationIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, ZALRONOR.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)

      Finally
      'Suppress Events - Off
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
      End Try

      'Not Dirty
      Me.IsDirty = False

    End With
  End Sub

  Sub SetControlInitialValues()


  End Sub

  ''' <summary>
  ''' Only the StockQtyTextBox limits are checked, and an empty value passes both tests. With
  ''' MinValue 0, a quantity of -5 adds one line, the message box shows it, and False is returned.
  ''' </summary>
  Function Main_PreSave() As Boolean
    With _cfg.Fields

      Dim Errors As New List(Of String)

      If .StockQtyTextBox.Value IsNot Nothing AndAlso .StockQtyTextBox.Value < .StockQtyTextBox.MinValue Then Errors.Add($"* Qty is less than the minimum value ({.StockQtyTextBox.MinValue})")
      If .StockQtyTextBox.Value IsNot Nothing AndAlso .StockQtyTextBox.Value > .StockQtyTextBox.MaxValue Then Errors.Add($"* Qty is greater than the maximum value ({.StockQtyTextBox.MaxValue})")

      If Errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, Errors), False)

      Return (Errors.Count = 0)

    End With
  End Function

  ''' <summary>
  ''' On success the returned value becomes CurrentStockID, so the next refresh loads that row.
  ''' Failures are logged only when they are not validation errors, but are always shown to the
  ''' user, and the row-version flag is copied in either case.
  ''' </summary>
  Function Main_Save() As Boolean

    With _cfg.Fields
      'Save 
      Dim saveResult As ProcResult = RENNONOR.DataLayer.Movement_StockMove.Execute(Nothing, Nothing, .ProductID, .ProductOptionID, .StockQtyTextBox.Value, .ToStockLocationIDComboBox.SelectedValue)

      If saveResult.Success Then
        .CurrentStockID = saveResult.ReturnValue
        Me.IsDirty = False

      Else

        If saveResult.IsNotValidation Then MainForm.LogScreenProcResultError(saveResult)

        'Show user the error
        MessageBoxHelper.ShowOK(saveResult.UserErrorMessage, False)
      End If

      _cfg.HasRowVersionValidation = saveResult.HasRowVersionValidation
      Return saveResult.Success

    End With
  End Function

End Class
End Namespace
