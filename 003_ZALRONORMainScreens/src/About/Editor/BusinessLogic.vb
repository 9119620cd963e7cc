' Handles the About dialog's behaviour through the shared Configuration passed to the constructor.
' PostInitialise_Action fills the read-only fields with application, library, database and
' emailing details when the screen is first shown. KeyDown maps keyboard shortcuts onto the single
' close button, and CancelButton_Click ends the dialog with a Cancel result.
Imports System.Reflection
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Settings

Namespace About.Editor
  Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub


    ''' <summary>
    ''' F11 only highlights the button. Alt+C acts only when the button's permission is FullAccess,
    ''' and then it runs the same handler as a click.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      With _cfg
        If e.KeyCode = Keys.F11 Then
          _cfg.Fields.MainCancelButton.Highlight()
        Else
          If (e.Alt And e.KeyCode = Keys.C) AndAlso (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess) Then
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
        End If
      End With
    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

      With _cfg.Fields
        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
      End With
    End Sub

    Friend Sub PostInitialise_Action()
      With _cfg.Fields
        .HeaderPanelTitleLabel.Caption = "About " & RENNONOR.AppDisplayName
        .LogoPictureBox.Bitmap = RENNONOR.ApplicationImage
        .LogoPictureBox.Size = New Size(144, 90)
        .LogoPictureBox.HideBorder()
        .AppVersionTextBox.Value = ZALRONOR.Common.Helpers.VersionHelper.GetVersionNumberAsString()
        .DLLVersionTextBox.Value = RalnoRo.WinForms.Helpers.WFVersionHelper.GetVersionNumberAsString()
        .DatabaseNameTextBox.Value = WFSV.PersistentSettings.LastDatabase
        .ServerNameTextBox.Value = WFSV.PersistentSettings.LastDatabaseServer
        .EmailingTextBox.Value = If(RENNONOR.UseLiveEmailRecipients, "Live", "Not Live")
        .LogoPictureBox_Label.Html = "<a href=""http://www.software-vendor.example"">www.software-vendor.example</a>"
        .RalnoRoLtd_Label.Caption = CType(Attribute.GetCustomAttribute(System.Reflection.Assembly.GetExecutingAssembly(), GetType(AssemblyCopyrightAttribute)), AssemblyCopyrightAttribute).Copyright
        .RalnoRoLtd_Label.TextAlignment = ContentAlignment.MiddleCenter
      End With
    End Sub

  End Class
End Namespace
