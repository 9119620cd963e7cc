' Moves data between the editor's controls and the data layer, and owns the dirty flag that the
' other classes read. RefreshControls runs with events suppressed: it blanks the controls on a
' first load, fills both combos from data-layer lists, and selects values from the cached
' stocktake record or the spawn location. Main_PreSave gathers user errors before a save.
' Main_Save writes the selection, keeps the returned ID and clears the dirty flag on success.
Option Explicit On
Option Strict On

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports System.Collections.Generic

Namespace Stocktake.Editor


    Public Class DataBinder
        'Fields'
        Private ReadOnly _cfg As Configuration

        'Public properties'
        Public Property IsDirty As Boolean = False

        'Constructor'
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            Me.IsDirty = False
        End Sub

        'Private functions: local data pull "all data"'
        Private Sub LoadScreenData()

        End Sub

        'Public sub'
        Public Sub RefreshControls()
            With _cfg.Fields
                ' Suppression is restored in Finally, so a failed list load does not leave events
                ' switched off. An early exit, however, skips the IsDirty reset below.
                WFSV.IsSuppressEvents = True
                Try

                ' Only a refresh before initialisation blanks the controls. Refreshing an
                ' initialised, dirty screen keeps StocktakeID and reloads the lists.
                If Not (_cfg.IsInitialised) Then
                    .StocktakeID = Nothing
                    .LocationIDComboBox.SelectedValue = Nothing
                    .StocktakeTypeIDComboBox.SelectedValue = Nothing
                End If

                Call LoadScreenData()

                If _cfg.IsAbortAndClose Then
                    Exit Sub
                End If

                SCREENDATA.LocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(Not .StocktakeID.HasValue)
                ' A failed list load throws a ScreenDataException, which Configuration.Refresh
                ' turns into abort-and-close.
                If Not (SCREENDATA.LocationIDComboBox_CACHEITEM.Success) Then Throw New Structures.ScreenDataException(SCREENDATA.LocationIDComboBox_CACHEITEM, False)
                .LocationIDComboBox.Initialize(SCREENDATA.LocationIDComboBox_CACHEITEM.Data, DAL.Silos.Location_SimpleList.Fields.LOCATIONID, DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)

                ' With a StocktakeID, the location comes from the cached stocktake record. Without
                ' one, it is set from the spawn parameters, but only while the screen is not yet
                ' initialised.
                If .StocktakeID.HasValue Then .LocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StockTake.Fields.LOCATIONID, True)

                If Not .StocktakeID.HasValue Then
                    If Not _cfg.IsInitialised Then .LocationIDComboBox.SelectedValue = _cfg.SpawnParameters.LocationID
                End If

                SCREENDATA.StocktakeTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.StocktakeType.Get()
                If Not (SCREENDATA.StocktakeTypeIDComboBox_CACHEITEM.Success) Then Throw New Structures.ScreenDataException(SCREENDATA.StocktakeTypeIDComboBox_CACHEITEM, False)
                .StocktakeTypeIDComboBox.Initialize(SCREENDATA.StocktakeTypeIDComboBox_CACHEITEM.Data, DAL.Silos.StocktakeType.Fields.STOCKTAKETYPEID, DAL.Silos.StocktakeType.Fields.STOCKTAKETYPENAME)

                If .StocktakeID.HasValue Then .StocktakeTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StockTake.Fields.STOCKTAKETYPEID, True)



                Finally
                WFSV.IsSuppressEvents = False
                End Try

                ' Freshly loaded controls count as unchanged.
                Me.IsDirty = False
            End With
        End Sub
        Public Sub SetControlInitialValues()

        End Sub

        'Public Function'
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields


                Dim userErrorMessage As New List(Of String)

                ' Messages are joined one per line into a single message box. Any message makes
                ' the method return False, which stops the save.
                If userErrorMessage.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, userErrorMessage), False)

                Return userErrorMessage.Count = 0


            End With
        End Function
        Public Function Main_Save() As Boolean
            With _cfg.Fields
                Dim result As DAL.Framework.ProcResult
                ' StocktakeID is Nothing for a new stocktake. After a successful save it holds
                ' result.ReturnValue, so the next save sends that ID.
                result = RENNONOR.DataLayer.StockTake.Save(.LocationIDComboBox.SelectedValue, .StocktakeID, .StocktakeTypeIDComboBox.SelectedValue)
                If result.Success Then
                    .StocktakeID = result.ReturnValue
                    Me.IsDirty = False
                Else
                    ' Validation failures only show their message, while other failures are also
                    ' logged.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
                End If

                ' This is copied on both success and failure.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation
                Return result.Success

            End With
        End Function

    End Class
End Namespace
