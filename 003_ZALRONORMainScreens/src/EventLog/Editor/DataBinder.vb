' Loads the Event Log record into the shared SCREENDATA cache and copies its values into the
' editor's three text boxes.
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Settings

Namespace EventLog.Editor
Public Class DataBinder

  Private ReadOnly _cfg As Configuration
  Public Property IsDirty As Boolean = False

  Public Sub New(configuration As Configuration)
    _cfg = configuration
    Me.IsDirty = False
  End Sub

  ''' <summary>
  ''' Fetches the record for the current EventLogID and clears the cache when there is no ID. A
  ''' failed fetch, or a result that is not exactly one row, throws ScreenDataException, which
  ''' Configuration.Refresh turns into an abort.
  ''' </summary>
  Private Sub LoadScreenData()

    With _cfg.Fields

      If .EventLogID.HasValue Then

        Dim item As ZALRONOR.Common.DAL.Framework.CacheItem
        item = Helpers.RENNONOR.DataLayer.EventLog.Get(.EventLogID)

        If item.Success = False Then
          Throw New Common.Structures.ScreenDataException(item, False)
        End If
        If item.IsSingleRow = False Then
          Throw New Common.Structures.ScreenDataException(item, True)
        End If

        SCREENDATA.CacheItem = item

      Else
        SCREENDATA.CacheItem = Nothing
      End If

    End With

  End Sub

  Public Sub RefreshControls()

    With _cfg.Fields
      ' Events stay suppressed while the values are written; the Finally turns them back on even
      ' when loading throws.
      WFSV.IsSuppressEvents = True
      Try

      ' Only before the first show: every value is cleared and the ID is taken from the spawn
      ' parameters.
      If _cfg.IsInitialised = False Then
        .EventLogID = Nothing
        .CompositeEventStatusNameTextBox.Value = Nothing
        .JobDisplayNameTextBox.Value = Nothing
        .NotesTextBox.Value = Nothing

        .EventLogID = _cfg.SpawnParameters.EventLogID
      End If

      Me.LoadScreenData()

      ' Leaving here still runs the Finally but skips resetting IsDirty.
      If _cfg.IsAbortAndClose Then
        Exit Sub
      End If

      If .EventLogID.HasValue Then
        .CompositeEventStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.EventLog.Fields.COMPOSITEEVENTSTATUSNAME)
      End If

      If .EventLogID.HasValue Then
        .JobDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.EventLog.Fields.JOBDISPLAYNAME)
      End If

      If .EventLogID.HasValue Then
        .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.EventLog.Fields.NOTES)
      End If

      Finally
      WFSV.IsSuppressEvents = False
      End Try
      Me.IsDirty = False
    End With

  End Sub

  Public Sub SetControlInitialValues()

  End Sub


End Class
End Namespace
