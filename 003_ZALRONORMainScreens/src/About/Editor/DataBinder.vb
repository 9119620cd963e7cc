' Blanks the About fields before first display and clears the dirty flag. Control events are
' suppressed while the values are reset, so no change handlers fire.
Imports RalnoRo.WinForms.Settings

Namespace About.Editor
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
    End Sub

    Public Sub RefreshControls()
      With _cfg.Fields
        WFSV.IsSuppressEvents = True
        If Not _cfg.IsInitialised Then
          .AppVersionTextBox.Value = Nothing
          .DatabaseNameTextBox.Value = Nothing
          .DLLVersionTextBox.Value = Nothing
          .EmailingTextBox.Value = Nothing
          .LogoPictureBox.Image = Nothing
          .ServerNameTextBox.Value = Nothing
        End If
        WFSV.IsSuppressEvents = False

        ' Resetting the flag stops Refresh from rebinding again until something marks the data
        ' dirty.
        IsDirty = False
      End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub


  End Class
End Namespace
