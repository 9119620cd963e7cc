' Builds the editor's controls and holds the key of the record being edited, with captions, sizes
' and security settings. Configuration, DataBinder and Controller all reach the controls through
' these properties. Every data control, its label and the save button are placed in the "Admin"
' security group, which ApplyInitialPermissions acts on. The permission-type combo is required and
' designed ReadWrite, while the two name boxes are designed ReadOnly. The header labels and the
' close button carry no security settings.
Namespace DBUserRoleSecurity.Editor
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration

#Region " Screen Fields "
Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

Public Property AppScreenID As Integer? = 4563
Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

''' <summary>
''' Nothing means a new record. It is set from SpawnParameters on the first load and replaced by the
''' saved ID after a successful Main_Save.
''' </summary>
Public Property UserRoleSecurityID As Integer? = Nothing
Public Property PermissionTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
Public Property PermissionTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
Public Property SecurityGroupNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
Public Property SecurityGroupNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
Public Property UserRoleNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
Public Property UserRoleNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

#End Region '-- Screen Fields


    Public Sub New(ByVal configuration As Configuration)

        _cfg = configuration

        Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Role Permission"}
        Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

            ' The ampersand makes C and S the access-key letters.
            Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            Me.MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            ' Ties saving to the same security group as the data fields.
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "Admin"

            Me.PermissionTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "PermissionTypeIDComboBox", .IsRequired = True, .Height = 23}
            Me.PermissionTypeIDComboBox.ControlPermissions.SecurityGroup = "Admin"
            Me.PermissionTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
            ' The asterisk in the caption matches IsRequired on the combo.
            Me.PermissionTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Permission Type: *"}
            Me.PermissionTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Admin"
            Me.SecurityGroupNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "SecurityGroupNameTextBox", .Height = 23}
            Me.SecurityGroupNameTextBox.ControlPermissions.SecurityGroup = "Admin"
            Me.SecurityGroupNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            Me.SecurityGroupNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Security Group:"}
            Me.SecurityGroupNameTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
            Me.UserRoleNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "UserRoleNameTextBox", .Height = 23}
            Me.UserRoleNameTextBox.ControlPermissions.SecurityGroup = "Admin"
            Me.UserRoleNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            Me.UserRoleNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "User Role:"}
            Me.UserRoleNameTextBox_Label.ControlPermissions.SecurityGroup = "Admin"


    End Sub


End Class
End Namespace
