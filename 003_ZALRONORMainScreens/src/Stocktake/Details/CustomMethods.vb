' Confirms a stocktake and keeps its item grid's difference and traffic-light columns current.
' Both handlers read the stocktake ID, location ID and grid from the shared configuration fields.
' Confirming runs four data-layer steps in a fixed order and stops at the first failed result.
' Editing an actual quantity recomputes that row's difference and colour.
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers

Namespace Stocktake.Details

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        ''' <summary>
        ''' Supplied by the constructor; both handlers read their fields from it, and it is
        ''' refreshed after a successful confirm.
        ''' </summary>
        Private _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub



        ''' <summary>
        ''' Answering No returns a cancel result and runs nothing. On Yes, a failed step returns a
        ''' CustomMethodError wrapping its result, so later steps, the message and the refresh are
        ''' skipped.
        ''' </summary>
        Friend Function ConfirmStockTakeButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult

            With _cfg.Fields

                If (MessageBoxHelper.ShowYesNo("Are you sure you want to confirm this stocktake?", False) = DialogResult.Yes) Then

                    Dim result As ProcResult
                    Dim cacheItem As CacheItem

                    'Confirm the stocktake
                    result = RENNONOR.DataLayer.StockTake_Confirm.Execute(.StocktakeID)
                    If Not result.Success Then Return New CustomMethodError(result)

                    'Populate the MovementIsCurrent flag for all related records
                    result = RENNONOR.DataLayer.Movement_CalcIsCurrent.Execute(.StocktakeID)
                    If Not result.Success Then Return New CustomMethodError(result)

                    'Populate the CurrentStock table for all items at the specified location
                    result = RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(.LocationID, Nothing, Nothing, Nothing)
                    If Not result.Success Then Return New CustomMethodError(result)

                    'Run the stock allocation correction calculator to ensure that quantities are correct for this location and item
                    Dim movementID As Integer?
                    ' Loads the movement rows tied to this stocktake so each can be corrected one
                    ' at a time below.
                    cacheItem = RENNONOR.DataLayer.Movement.Get(Nothing, Nothing, False, Nothing, 4, Nothing, Nothing, Nothing, Nothing, Nothing, .StocktakeID, Nothing)
                    If Not cacheItem.Success Then Return New CustomMethodError(cacheItem)

                    ' If the table has no rows, no correction runs and the confirm still reports
                    ' success.
                    For Each row As DataRow In cacheItem.Data.Rows
                        movementID = row.Field(Of Integer?)(Movement.Fields.MOVEMENTID)

                        result = RENNONOR.DataLayer.StockAllocation_Correction.Execute(movementID)
                        If Not result.Success Then Return New CustomMethodError(result)
                    Next

                    MessageBoxHelper.ShowOK("The stocktake has been confirmed", False)

                    ' Reloads the form only after every step has succeeded.
                    _cfg.Refresh()

                    Return New CustomMethodSuccess
                Else
                    Return New CustomMethodCancel
                End If

            End With

        End Function



        ''' <summary>
        ''' Only edits to ActualItemQty recalculate anything; changes to any other column just
        ''' return success.
        ''' </summary>
        Friend Function StocktakeItemGrid_CellValueChanged(sender As Object, row As GridRow, column As GridColumn) As ICustomMethodResult
            Dim f As Fields = _cfg.Fields

            If column Is Fields.StocktakeItemGrid_Columns.ActualItemQty Then

                ' Example: actual 8 and expected 10 give -2, which is Red; actual 12 gives 2,
                ' which is Yellow; equal values give 0, which is Green.
                Dim itemQtyDifference As Decimal? _
                    = row.Value(Fields.StocktakeItemGrid_Columns.ActualItemQty) _
                    - row.Value(Fields.StocktakeItemGrid_Columns.ExpectedItemQty)
                row.Value(Fields.StocktakeItemGrid_Columns.ItemQtyDifference) = itemQtyDifference

                ' If the difference is Nothing, both comparisons are false, so the row falls
                ' through to Red.
                If itemQtyDifference = 0 Then

                    ' Green
                    row.Value(Fields.StocktakeItemGrid_Columns.TrafficLightID) = Enums.TrafficLight.Green

                ElseIf itemQtyDifference > 0 Then
                    ' Yellow
                    row.Value(Fields.StocktakeItemGrid_Columns.TrafficLightID) = Enums.TrafficLight.Yellow
                Else
                    ' Red
                    row.Value(Fields.StocktakeItemGrid_Columns.TrafficLightID) = Enums.TrafficLight.Red
                End If

                ' Redraws the grid so the new difference and colour show.
                f.StocktakeItemGrid.Refresh()

            End If

            Return New CustomMethodSuccess
        End Function

    End Class

End Namespace
