#Region " Imports "

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Cache
Imports ZALRONOR.Common.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Forms
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Collections
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports System.Drawing


#End Region

Namespace Login_Full.Editor

  ''' <summary>
  ''' Builds every control with its caption, size and security group. The permissions themselves are
  ''' applied later by Configuration.ApplyInitialPermissions.
  ''' </summary>
  Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Fills every control property except HeaderPanelUserInfoLabel, which no code in this class
    ''' assigns, so that property is still Nothing when construction returns.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
      ' IFields exposes this as a nullable Integer, but this constructor always assigns it first,
      ' so it is never Nothing on a constructed instance.
      Me.AppScreenID = 3805
      Me._cfg = configuration

      ' Both header fonts come from StyleHelper.GetFont, at 14 points for the title and 12 for the
      ' subtitle. The subtitle gets only a font and a colour here, with no caption.
      Me.HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0!, False, False), .ForeColor = Color.White, .Caption = "Login"}
      Me.HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0!, False, False), .ForeColor = Color.Yellow}

      ' The "&" makes C the Alt-key mnemonic. Unlike the save button, this one is not marked
      ' IsDataAction.
      Me.MainCancelButton = New Button With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}

      ' This caption is replaced with "OK" in ShowScreen. The close button above gets no security
      ' group and is not listed in ApplyInitialPermissions.
      Me.MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      ' The same security group literal is repeated on every secured control below. Renaming the
      ' group therefore means editing each copy, because none of them is shared through a
      ' constant.
      Me.MainSaveButton.ControlPermissions.SecurityGroup = "Universal Full Access"

      ' The four login inputs are IsRequired with Full design permission, and the "*" in their
      ' labels marks that. Each Name string matches its property name, so keep both in step when
      ' renaming.
      Me.DatabaseNameTextBox = New NonMaskedTextBox With {.Name = "DatabaseNameTextBox", .IsRequired = True, .Height = 23}
      ' The security group is set first and the design permission second, and each text box below
      ' follows this order.
      Me.DatabaseNameTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
      ' Only the text boxes receive a DesignPermissionType. The labels below get a security group
      ' alone.
      Me.DatabaseNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Full

      ' Each label is a separate object that is not linked to its box by any property. The
      ' "_Label" suffix is the only thing that pairs them.
      Me.DatabaseNameTextBox_Label = New Label With {.Caption = "Database: *"}
      Me.DatabaseNameTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

      ' IsPassword is set only on this box.
      Me.PasswordNameTextBox = New NonMaskedTextBox With {.Name = "PasswordNameTextBox", .IsRequired = True, .IsPassword = True, .Height = 23}
      Me.PasswordNameTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
      Me.PasswordNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Full

      Me.PasswordNameTextBox_Label = New Label With {.Caption = "Password: *"}
      Me.PasswordNameTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

      Me.ServerNameTextBox = New NonMaskedTextBox With {.Name = "ServerNameTextBox", .IsRequired = True, .Height = 23}
      Me.ServerNameTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
      Me.ServerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Full

      Me.ServerNameTextBox_Label = New Label With {.Caption = "Server: *"}
      Me.ServerNameTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

      Me.UserNameTextBox = New NonMaskedTextBox With {.Name = "UserNameTextBox", .IsRequired = True, .Height = 23}
      Me.UserNameTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
      Me.UserNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Full

      Me.UserNameTextBox_Label = New Label With {.Caption = "Username: *"}
      Me.UserNameTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

      ' Display-only: its design permission is ReadOnly and it is not required, so its label has
      ' no asterisk.
      Me.VersionTextBox = New NonMaskedTextBox With {.Name = "VersionTextBox", .Height = 23}
      Me.VersionTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
      ' This is the one text box with ReadOnly rather than Full, which together with IsRequired
      ' being left unset is why it is treated as display-only.
      Me.VersionTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

      Me.VersionTextBox_Label = New Label With {.Caption = "Version:"}
      Me.VersionTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

    End Sub

    ''' <summary>
    ''' All these properties are auto-implemented and have no validation, so a caller can replace
    ''' any control after construction.
    ''' </summary>
    Public Property HeaderPanelTitleLabel() As RalnoRo.WinForms.Controls.Labels.Label _
    Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel() As RalnoRo.WinForms.Controls.Labels.Label _
    Implements IFields.HeaderPanelSubTitleLabel

    ''' <summary>
    ''' Because nothing here sets it, code that reads this through IFields must allow for Nothing.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel() As RalnoRo.WinForms.Controls.Labels.Label _
    Implements IFields.HeaderPanelUserInfoLabel

    Public Property AppScreenID() As Integer? _
    Implements IFields.AppScreenID

    ''' <summary>
    ''' This property and the ones after it are not part of IFields, so code that holds only an
    ''' IFields reference cannot reach the buttons or the login inputs.
    ''' </summary>
    Public Property MainSaveButton() As Button

    Public Property MainCancelButton() As Button

    Public Property DatabaseNameTextBox_Label() As Label

    Public Property DatabaseNameTextBox() As NonMaskedTextBox

    Public Property PasswordNameTextBox_Label() As Label

    Public Property PasswordNameTextBox() As NonMaskedTextBox

    Public Property ServerNameTextBox_Label() As Label

    Public Property ServerNameTextBox() As NonMaskedTextBox

    Public Property UserNameTextBox_Label() As Label

    Public Property UserNameTextBox() As NonMaskedTextBox

    Public Property VersionTextBox_Label() As Label

    Public Property VersionTextBox() As NonMaskedTextBox

  End Class

End Namespace
