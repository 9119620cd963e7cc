' Builds the controls for a login screen and exposes them as properties, some of them through
' IFields. The constructor creates the header labels, the Close and Save buttons, and a label and
' input control for each of username, password, version and instance. Every one of these controls
' except the header labels and the Close button gets the security group "Universal Full Access".
' The username, password and instance inputs are editable (PermissionType.Update), while the
' version box is set to PermissionType.ReadOnly.
Imports ZALRONOR.Common

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Utility
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Structs

Namespace Login_Instance.Editor
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Configuration passed to the constructor, fixed for the life of the instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ' Sets screen constants
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' Both fonts use the same flags; only the size differs (14 for the title, 12 for the
            ' subtitle).
            Dim titleFont As System.Drawing.Font = StyleHelper.GetFont(14, False, False)
            Dim subtitleFont As System.Drawing.Font = StyleHelper.GetFont(12, False, False)

            HeaderPanelTitleLabel = New Labels.Label With {.Font = titleFont, .ForeColor = Color.White, .Caption = "Login"}
            ' The subtitle gets no caption here, so its text must be set elsewhere before it shows
            ' anything.
            HeaderPanelSubTitleLabel = New Labels.Label With {.Font = subtitleFont, .ForeColor = Color.Yellow}

            ' Both buttons share a height of 29 and have DefaultTabStop off, so their tab
            ' behaviour differs from the inputs below.
            MainCancelButton = New Buttons.Button With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Universal Full Access" '// Requires Full Access

            ' IsRequired matches the trailing "*" in the label caption, and IsPassword marks this
            ' as the password entry.
            PasswordNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "PasswordNameTextBox", .IsRequired = True, .IsPassword = True, .Height = 23}
            PasswordNameTextBox.ControlPermissions.SecurityGroup = "Universal Full Access" '// Requires Full Access
            PasswordNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            PasswordNameTextBox_Label = New Labels.Label With {.Caption = "Password: *"}
            PasswordNameTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access" '// Requires Full Access

            UserNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "UserNameTextBox", .IsRequired = True, .Height = 23}
            UserNameTextBox.ControlPermissions.SecurityGroup = "Universal Full Access" '// Requires Full Access
            UserNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            UserNameTextBox_Label = New Labels.Label With {.Caption = "Username: *"}
            UserNameTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access" '// Requires Full Access

            ' This box is the only one not marked required, and its design permission is ReadOnly
            ' rather than Update.
            VersionTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "VersionTextBox", .Height = 23}
            VersionTextBox.ControlPermissions.SecurityGroup = "Universal Full Access" '// Requires Full Access
            VersionTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            VersionTextBox_Label = New Labels.Label With {.Caption = "Version:"}
            VersionTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access" '// Requires Full Access

            ' "n0" is the .NET numeric format with group separators and no decimals, so 3806
            ' displays as "3,806" in an English culture.
            AppInstanceComboBox = New ComboBoxes.ComboBox With {.Name = "AppInstanceComboBox", .FormatString = "n0", .Height = 23}
            AppInstanceComboBox.ControlPermissions.SecurityGroup = "Universal Full Access" '// Requires Full Access
            AppInstanceComboBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            AppInstanceComboBox_Label = New Labels.Label With {.Caption = "Instance:"}
            AppInstanceComboBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access" '// Requires Full Access

        End Sub

#Region " Fields "

#Region " Constants "
        Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel
        Public Property AppScreenID As Integer? = 3806 Implements IFields.AppScreenID
        Public Property MainSaveButton As Buttons.Button Implements IFields.MainSaveButton
        Public Property MainCancelButton As Buttons.Button Implements IFields.MainCancelButton
        ''' <summary>
        ''' DatabaseName, IsFullLogin and ServerName start as Nothing. Only DatabaseName is part of
        ''' IFields, so the other two are reachable only through this concrete class. The nullable
        ''' Boolean allows three states: unset, True and False.
        ''' </summary>
        Public Property DatabaseName As String = Nothing Implements IFields.DatabaseName
        Public Property IsFullLogin As Boolean? = Nothing
        Public Property ServerName As String = Nothing

#End Region

#End Region

#Region " Input "
        ''' <summary>
        ''' Only the instance combo box and its label are exposed through IFields; the password,
        ''' username and version controls are reachable only through this class.
        ''' </summary>
        Public Property PasswordNameTextBox_Label As Labels.Label
        Public Property PasswordNameTextBox As TextBoxes.NonMaskedTextBox

        Public Property UserNameTextBox_Label As Labels.Label
        Public Property UserNameTextBox As TextBoxes.NonMaskedTextBox

        Public Property VersionTextBox_Label As Labels.Label
        Public Property VersionTextBox As TextBoxes.NonMaskedTextBox

        Public Property AppInstanceComboBox_Label As Labels.Label Implements IFields.AppInstanceComboBoxLabel
        Public Property AppInstanceComboBox As ComboBoxes.ComboBox Implements IFields.AppInstanceComboBox
#End Region

    End Class
End Namespace
