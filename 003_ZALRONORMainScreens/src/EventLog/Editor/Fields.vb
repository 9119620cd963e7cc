' Creates and holds the Event Log editor's controls and the EventLogID they display. All three
' text boxes share the System security group and a designed permission type of Disabled. Their
' labels get the same group. Configuration.ApplyInitialPermissions applies the permission types,
' DataBinder fills the Value of each box, and BusinessLogic colours the status box and drives
' MainCancelButton.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers

Namespace EventLog.Editor
Public Class Fields
  Implements IFields

  Private ReadOnly _cfg As Screens.EventLog.Editor.Configuration

#Region "  Public Interface Code "
#Region "    Properties "

  Public Property HeaderPanelTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

  Public Property AppScreenID As Integer? = 944
  Public Property MainCancelButton As Controls.Buttons.Button Implements IFields.MainCancelButton
  ''' <summary>
  ''' Internal (screen) Hande to the Main Field on which all other fields depend
  ''' </summary>
  Public Property EventLogID As Integer? = Nothing
  Public Property CompositeEventStatusNameTextBox_Label As Controls.Labels.Label
  Public Property CompositeEventStatusNameTextBox As Controls.TextBoxes.NonMaskedTextBox
  Public Property JobDisplayNameTextBox_Label As Controls.Labels.Label
  Public Property JobDisplayNameTextBox As Controls.TextBoxes.NonMaskedTextBox
  Public Property NotesTextBox_Label As Controls.Labels.Label
  Public Property NotesTextBox As Controls.TextBoxes.NonMaskedTextBox

#End Region

  Sub New(configuration As Screens.EventLog.Editor.Configuration)
    _cfg = configuration

    ' The title carries the fixed caption, while the subtitle starts empty.
    Me.HeaderPanelTitleLabel = New Controls.Labels.Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Event Log"}
    Me.HeaderPanelSubTitleLabel = New Controls.Labels.Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

    ' The ampersand makes Alt+C the mnemonic shown in the Close caption, which matches the Alt+C
    ' handling in BusinessLogic.KeyDown.
    Me.MainCancelButton = New Controls.Buttons.Button With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}

    Me.CompositeEventStatusNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "CompositeEventStatusNameTextBox", .Height = 23}
    With CompositeEventStatusNameTextBox
      .ControlPermissions.SecurityGroup = "System"
      .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
    End With
    ' Labels get only the security group; no permission type is set for them here.
    CompositeEventStatusNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Event Status:"}
    CompositeEventStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

    Me.JobDisplayNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "JobDisplayNameTextBox", .Height = 23}
    With JobDisplayNameTextBox
      .ControlPermissions.SecurityGroup = "System"
      .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
    End With
    JobDisplayNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Job:"}
    JobDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

    ' The only multi-line box; it holds the event details text loaded from the NOTES field.
    Me.NotesTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "NotesTextBox", .IsMultiLine = True, .Height = 23}
    With NotesTextBox
      .ControlPermissions.SecurityGroup = "System"
      .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
    End With
    NotesTextBox_Label = New Controls.Labels.Label With {.Caption = "Event Details:"}
    NotesTextBox_Label.ControlPermissions.SecurityGroup = "System"

  End Sub

#End Region
End Class
End Namespace
