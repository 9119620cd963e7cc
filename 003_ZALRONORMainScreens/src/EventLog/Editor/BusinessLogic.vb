' Handles the Event Log editor's keyboard shortcuts, closing and status colouring. It reads
' controls through the Configuration's Fields and record values from the SCREENDATA cache.
' Configuration forwards key presses here. It also calls ApplyTrafficLight on every Refresh, after
' DataBinder has loaded the cache.
Imports ZALRONOR.Common

Namespace EventLog.Editor
Public Class BusinessLogic
  Private ReadOnly _cfg As Configuration

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

  Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
    With _cfg

      ' F11 only highlights the Close button. Alt+C selects the button and closes the dialog, but
      ' only while its permission type is Enabled.
      If e.KeyCode = Keys.F11 Then
        _cfg.Fields.MainCancelButton.Highlight()
      ElseIf e.Alt = True And e.KeyCode = Keys.C Then
        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
          .Fields.MainCancelButton.Select()
          .BusinessLogic.CancelButton_Click(Nothing, Nothing)
        End If
      End If
    End With
  End Sub

  Public Sub CancelButton_Click(sender As Object, e As EventArgs)

    With _cfg.Fields
      ' Sets Cancel as the dialog result; on a form shown modally, setting DialogResult closes it.
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
    End With

  End Sub

  Friend Sub ApplyTrafficLight()

    With _cfg.Fields
      ' The colours are reset to the defaults first, so a screen with no record, or a record with
      ' no traffic light, never keeps the previous colours.
      .CompositeEventStatusNameTextBox.ForeColor = Nothing
      .CompositeEventStatusNameTextBox.ReadOnlyBackColor = Helpers.TrafficLightHelper.TrafficLightBGColour(12)

      If .EventLogID.HasValue Then

        If Helpers.GeneralHelpers.IsNotEmpty(SCREENDATA.CacheItem.Data) Then
          If SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.EventLog.Fields.TRAFFICLIGHTID) IsNot Nothing Then
            .CompositeEventStatusNameTextBox.ForeColor = Helpers.TrafficLightHelper.TrafficLightFGColour(SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.EventLog.Fields.TRAFFICLIGHTID))
            .CompositeEventStatusNameTextBox.ReadOnlyBackColor = Helpers.TrafficLightHelper.TrafficLightBGColour(SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.EventLog.Fields.TRAFFICLIGHTID))
          End If
        End If

      End If

      .CompositeEventStatusNameTextBox.ControlPermissions.ApplyPermissionType()

    End With

  End Sub

End Class
End Namespace
