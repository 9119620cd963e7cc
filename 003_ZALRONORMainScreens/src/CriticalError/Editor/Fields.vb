' Builds every control the critical-error dialog shows: header labels, the notes text box and its
' prompt, three fixed message labels, and the Close and Save buttons. Only the constructor does
' work, setting captions, sizes and security settings. The other screen classes then read and
' change these controls. For example, Configuration renames Save to 'Send' and BusinessLogic
' changes Cancel's caption.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace CriticalError.Editor
Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 5395 Implements IFields.AppScreenID
    Public Property MainSaveButton As Button Implements IFields.MainSaveButton
    Public Property MainCancelButton As Button Implements IFields.MainCancelButton

    Public Property TopText_Label As Label

    Public Property BottomText1_Label As Label

    Public Property BottomText2_Label As Label

    Public Property NotesTextBox_Label As Label

    Public Property NotesTextBox As NonMaskedTextBox

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' Header Panel Title
        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White}
        HeaderPanelTitleLabel.Caption = "Critical Error"
        ' Header Panel Sub Title
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' Footer Panel Buttons
        Dim cancelButton As New Button() With {.Caption = "&Close"}
        cancelButton.Height = 29
        cancelButton.DefaultTabStop = False
        MainCancelButton = cancelButton
        Dim saveButton As New Button() With {.IsDataAction = True, .Caption = "&Save"}
        saveButton.Height = 29
        saveButton.DefaultTabStop = False
        MainSaveButton = saveButton
        ' Save, the notes box and its label share this security group, while Cancel is given none.
        MainSaveButton.ControlPermissions.SecurityGroup = "Universal Full Access"

        NotesTextBox = New NonMaskedTextBox() With {.Name = "NotesTextBox", .IsMultiLine = True}
        NotesTextBox.Height = 23
        NotesTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        ' The notes box is the only control here given a design permission, ReadWrite.
        NotesTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadWrite
        NotesTextBox_Label = New Label() With {.Caption = "To help us diagnose the problem, please describe what you were doing" & vbCrLf &
                                                          "when this error occurred:"}
        NotesTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

        TopText_Label = New Label() With {.Caption = "A critical error has occurred and the application now needs to restart."}

        ' vbCrLf splits the longer captions over two lines.
        BottomText1_Label = New Label() With {.Caption = "Pressing 'Send' will submit this information to Fabrikam Support along with" & vbCrLf &
                                                         "a screenshot of the application window."}
        BottomText2_Label = New Label() With {.Caption = "If you would prefer to not submit this information, please press 'Cancel'."}

    End Sub

End Class
End Namespace
