' Loads one current-stock row into the scrap editor's controls and turns the edited values into a
' scrap movement save. RefreshControls clears the fields on first use and takes CurrentStockID
' from the spawn parameters. It then calls LoadScreenData to put the row into the SCREENDATA
' module's shared CacheItem and copies its columns into the Fields object held by the shared
' Configuration. Main_PreSave range-checks the quantity, and Main_Save sends the keys, notes and
' quantity to the data layer. IsDirty is reset after each completed load and each successful save.
Imports RalnoRo.WinForms.Settings

Namespace Stock_Scrap.Editor
    Public Class DataBinder
        ''' <summary>
        ''' Shared screen configuration; its Fields object holds every control and key this class
        ''' reads and writes.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Fetches the stock row for CurrentStockID into SCREENDATA.CacheItem, or sets it to
        ''' Nothing when there is no ID. A failed fetch throws ScreenDataException with False, and a
        ''' result that is not exactly one row throws it with True. CacheItem is only assigned after
        ''' both checks pass.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                If .CurrentStockID.HasValue Then
                    Dim cacheItem = Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock.Get(Nothing, .CurrentStockID, Nothing, Nothing, Nothing)
                    If Not cacheItem.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(cacheItem, False)
                    If Not cacheItem.IsSingleRow Then Throw New ZALRONOR.Common.Structures.ScreenDataException(cacheItem, True)
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If

            End With

        End Sub

        Public Sub RefreshControls()

            With _cfg.Fields

                ' Suppression stays on for the whole refresh, and the Finally switches it off even
                ' when LoadScreenData throws or the method exits early.
                WFSV.IsSuppressEvents = True
                Try

                ' Only the first refresh clears every key and control and takes CurrentStockID
                ' from the spawn parameters. Later refreshes keep the current CurrentStockID, such
                ' as the one Main_Save sets after a save.
                If Not _cfg.IsInitialised Then
                    .CurrentStockID = Nothing
                    .LocationID = Nothing
                    .ProductID = Nothing
                    .ProductOptionID = Nothing
                    .StockLocationID = Nothing
                    .LocationNameTextBox.Value = Nothing
                    .NotesTextBox.Value = Nothing
                    .ProductNameTextBox.Value = Nothing
                    .ProductOptionNameTextBox.Value = Nothing
                    .StockLocationNameTextBox.Value = Nothing
                    .StockQtyTextBox.Value = Nothing

                    .CurrentStockID = _cfg.SpawnParameters.CurrentStockID
                End If

                LoadScreenData()
                ' Exit Sub inside the Try still runs the Finally, but it skips the IsDirty reset
                ' at the end.
                If _cfg.IsAbortAndClose Then Exit Sub

                ' Columns are copied only when an ID exists; with no ID, CacheItem is Nothing and
                ' the controls keep their current values.
                If .CurrentStockID.HasValue Then .LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.Movement_CurrentStock.Fields.LOCATIONID, True)
                If .CurrentStockID.HasValue Then .ProductID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.Movement_CurrentStock.Fields.PRODUCTID, True)
                If .CurrentStockID.HasValue Then .ProductOptionID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.Movement_CurrentStock.Fields.PRODUCTOPTIONID, True)
                If .CurrentStockID.HasValue Then .StockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.Movement_CurrentStock.Fields.STOCKLOCATIONID, True)

                If .CurrentStockID.HasValue Then .LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Movement_CurrentStock.Fields.LOCATIONNAME, True)
                If .CurrentStockID.HasValue Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Movement_CurrentStock.Fields.NOTES, True)
                If .CurrentStockID.HasValue Then .ProductNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Movement_CurrentStock.Fields.PRODUCTNAME, True)
                If .CurrentStockID.HasValue Then .ProductOptionNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Movement_CurrentStock.Fields.PRODUCTOPTIONNAME, True)
                If .CurrentStockID.HasValue Then .StockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Movement_CurrentStock.Fields.STOCKLOCATIONNAME, True)
                If .CurrentStockID.HasValue Then .StockQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(ZALRONOR.Common.DAL.Silos.Movement_CurrentStock.Fields.STOCKQTY, True)


                Finally
                WFSV.IsSuppressEvents = False
                End Try
                IsDirty = False
            End With

        End Sub

        Public Sub SetControlInitialValues()
        End Sub

        Public Property IsDirty As Boolean = False

#Region "Buttons"

        ''' <summary>
        ''' Checks the quantity against the control's own bounds, which Fields sets to 0 and
        ''' 100000000000. Entering -5 adds only the line "* Qty is less than the minimum value (0)",
        ''' shows it in a message box and returns False. An empty quantity skips both checks and
        ''' returns True.
        ''' </summary>
        Public Function Main_PreSave() As Boolean 'Return False to abort Click event

            With _cfg.Fields
                Dim errorsList As New List(Of String)

                If .StockQtyTextBox.Value IsNot Nothing AndAlso
                        .StockQtyTextBox.Value < .StockQtyTextBox.MinValue Then _
                    errorsList.Add(String.Format("* Qty is less than the minimum value ({0})", .StockQtyTextBox.MinValue))
                If .StockQtyTextBox.Value IsNot Nothing AndAlso
                        .StockQtyTextBox.Value > .StockQtyTextBox.MaxValue Then _
                    errorsList.Add(String.Format("* Qty is greater than the maximum value ({0})", .StockQtyTextBox.MaxValue))

                If errorsList.Count > 0 Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorsList), False)
                End If
                Return errorsList.Count = 0
            End With

        End Function

        Public Function Main_Save() As Boolean

            With _cfg.Fields
                ' Sends the notes, product, option, stock location and quantity; LocationID is
                ' loaded but not passed here.
                Dim result As Common.DAL.Framework.ProcResult = Common.Helpers.RENNONOR.DataLayer.Movement_StockScrap.Execute(
                    Nothing,
                    .NotesTextBox.Value,
                    .ProductID,
                    .ProductOptionID,
                    .StockLocationID,
                    .StockQtyTextBox.Value)
                If result.Success Then
                    ' handle a new Master record being saved and set controls to now behave as an Edit record.
                    .CurrentStockID = result.ReturnValue
                    IsDirty = False

                Else
                    ' Only non-validation failures are logged, but every failure shows the user
                    ' error message.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Scrap\Stock_Scrap.Editor\DataBinder.vb", "Main_Save")
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
                End If

                ' Copied on both success and failure, so the configuration holds the outcome of
                ' the latest save attempt.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation

                Return result.Success
            End With
        End Function
#End Region

    End Class

End Namespace
