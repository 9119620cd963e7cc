' Loads one current-stock row into the stock correction editor's controls and saves a correction
' from them. RefreshControls clears the fields while _cfg.IsInitialised is false and takes the
' stock ID from the spawn parameters. It then calls LoadScreenData to fetch the row into
' SCREENDATA.CacheItem and copies its IDs, names and quantity into _cfg.Fields with events
' suppressed. Main_PreSave checks the entered quantity, and Main_Save sends it with the product,
' option and stock location IDs that RefreshControls placed on Fields. Both share _cfg and
' IsDirty.
Option Explicit On
Option Infer Off

Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace Stock_Correction.Editor

    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared by the constructor, at the end of a completed RefreshControls and after a
        ''' successful save; nothing in this class sets it True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#Region " Constructors "

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            Me.IsDirty = False
        End Sub

#End Region 'Constructors

#Region " Public Methods "

        ''' <summary>
        ''' A failed fetch or a result that is not exactly one row throws ScreenDataException, with
        ''' True passed only for the row-count case. With no CurrentStockID the cache item is set to
        ''' Nothing, which is why every read in RefreshControls is guarded by
        ''' CurrentStockID.HasValue.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields
                If .CurrentStockID.HasValue Then
                    Dim cacheItem As Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.Movement_CurrentStock.Get(Nothing, .CurrentStockID, Nothing, Nothing, Nothing)
                    If Not cacheItem.Success Then Throw New Common.Structures.ScreenDataException(cacheItem, False)
                    If Not cacheItem.IsSingleRow Then Throw New Common.Structures.ScreenDataException(cacheItem, True)
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With

        End Sub

        Public Sub RefreshControls()

            With _cfg.Fields
                ' Suppressing events keeps handlers from reacting to these programmatic value
                ' changes. The Finally block turns it back on even if LoadScreenData throws or the
                ' early Exit Sub runs.
                WFSV.IsSuppressEvents = True
                Try

                ' Only the first refresh resets everything and takes CurrentStockID from the spawn
                ' parameters. Later refreshes keep the current ID, such as one set by Main_Save.
                If Not _cfg.IsInitialised Then
                    .CurrentStockID = Nothing
                    .LocationID = Nothing
                    .ProductID = Nothing
                    .ProductOptionID = Nothing
                    .StockLocationID = Nothing
                    .LocationNameTextBox.Value = Nothing
                    .ProductNameTextBox.Value = Nothing
                    .ProductOptionNameTextBox.Value = Nothing
                    .StockLocationNameTextBox.Value = Nothing
                    .StockQtyTextBox.Value = Nothing
                    .ActualQtyTextBox.Value = Nothing
                    .NotesTextBox.Value = Nothing
                    .CurrentStockID = _cfg.SpawnParameters.CurrentStockID
                End If

                LoadScreenData()

                ' The early exit still runs the Finally block but skips the IsDirty reset after
                ' End Try.
                If _cfg.IsAbortAndClose Then
                    Exit Sub
                End If

                ' =======================================
                ' *** CONFIGURE DATA CONTROLS: START  ***
                ' =======================================

                If .CurrentStockID.HasValue Then
                    ' With no CurrentStockID these fields keep their previous values, which are
                    ' Nothing after the initial clear. ActualQty and Notes are never filled from
                    ' the row.
                    .LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Movement_CurrentStock.Fields.LOCATIONID, True)
                End If
                If .CurrentStockID.HasValue Then
                    .ProductID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Movement_CurrentStock.Fields.PRODUCTID, True)
                End If
                If .CurrentStockID.HasValue Then
                    .ProductOptionID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Movement_CurrentStock.Fields.PRODUCTOPTIONID, True)
                End If
                If .CurrentStockID.HasValue Then
                    .StockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Movement_CurrentStock.Fields.STOCKLOCATIONID, True)
                End If

                If .CurrentStockID.HasValue Then
                    .LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Movement_CurrentStock.Fields.LOCATIONNAME, True)
                End If
                If .CurrentStockID.HasValue Then
                    .ProductNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Movement_CurrentStock.Fields.PRODUCTNAME, True)
                End If
                If .CurrentStockID.HasValue Then
                    .ProductOptionNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Movement_CurrentStock.Fields.PRODUCTOPTIONNAME, True)
                End If
                If .CurrentStockID.HasValue Then
                    .StockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Movement_CurrentStock.Fields.STOCKLOCATIONNAME, True)
                End If
                If .CurrentStockID.HasValue Then
                    .StockQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.Movement_CurrentStock.Fields.STOCKQTY, True)
                End If

                ' =======================================
                ' *** CONFIGURE DATA CONTROLS: END    ***
                ' =======================================

                Finally
                WFSV.IsSuppressEvents = False
                End Try
                Me.IsDirty = False
            End With

        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        Public Function Main_PreSave() As Boolean

            With _cfg.Fields
                ' A null Actual Qty is not checked here. For example, -1 against MinValue 0 adds
                ' one message, shows it, and returns False, so the save should not proceed.
                Dim msgList As New Collections.Generic.List(Of String)

                ' === Actual Qty : is not null and is less than the minimum Value (0) ===
                If Not (.ActualQtyTextBox.Value Is Nothing) AndAlso .ActualQtyTextBox.Value < .ActualQtyTextBox.MinValue Then
                    msgList.Add(String.Format("* Actual Qty is less than the minimum value ({0})", .ActualQtyTextBox.MinValue))
                End If

                If msgList.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, msgList), False)
                End If
                Return (msgList.Count = 0)

            End With

        End Function

        Public Function Main_Save() As Boolean

            With _cfg.Fields

                ' The second argument is always passed as Nothing, and the notes value is
                ' converted with CStr before the call.
                Dim result As Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.Movement_StockCorrection.Execute( _
                    .ActualQtyTextBox.Value, Nothing, CStr(.NotesTextBox.Value), _
                    .ProductID, .ProductOptionID, .StockLocationID)

                If result.Success Then

                    ' The procedure's return value replaces the stock ID, so the next refresh on
                    ' an initialised screen loads the row it names.
                    .CurrentStockID = result.ReturnValue
                    Me.IsDirty = False

                Else

                    ' if this is not a recoverable error (eg: concurency check. etc..) then log it.
                    If result.IsNotValidation Then
                        ' Only non-validation failures are logged, but the user message is shown
                        ' for every failure.
                        MainForm.LogScreenProcResultError(result)
                    End If
                    MessageBoxHelper.ShowOK(result.UserErrorMessage, False)

                End If

                ' Copied whether the save succeeded or failed, so callers can inspect it after
                ' either outcome.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation
                Return result.Success

            End With

        End Function

#End Region 'Public Methods

    End Class

End Namespace
