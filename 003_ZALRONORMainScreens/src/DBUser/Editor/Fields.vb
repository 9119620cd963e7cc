' Builds and holds the controls and state values that the user editor screen works with, exposing
' each through the IFields interface. The constructor creates the title and subtitle labels, the
' three main action buttons and each editor control with its paired caption label. It gives each
' of them sizes, length limits, required flags and a security group where it sets them. The
' nullable state properties other than AppScreenID start as Nothing, so code that reads them must
' handle the unset case.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security


Namespace DBUser.Editor

    ''' <summary>
    ''' Every IFields member is an auto property, so callers can replace any control or value after
    ''' construction, and nothing here reacts to that change.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Set only in the constructor, because it is ReadOnly.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Main Header Fields"

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' The constructor does not assign HeaderPanelUserInfoLabel, so it stays Nothing until
        ''' something sets it; check for Nothing before use.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region "Main Fields"

        ''' <summary>
        ''' AppScreenID starts at 749, unlike the other nullable state properties here, which start
        ''' as Nothing.
        ''' </summary>
        Public Property AppScreenID() As Integer? = 749 Implements IFields.AppScreenID
        Public Property MainSaveButton As Button Implements IFields.MainSaveButton
        Public Property MainCancelButton As Button Implements IFields.MainCancelButton
        Public Property MainDeleteButton As Button Implements IFields.MainDeleteButton
        ''' <summary>
        ''' DBUserID, HasTwoFactor and IsWebUser are nullable, so an unset value stays distinct from
        ''' 0 or False.
        ''' </summary>
        Public Property DBUserID() As Integer? = Nothing Implements IFields.DBUserID
        Public Property HasTwoFactor As Boolean? = Nothing Implements IFields.HasTwoFactor
        Public Property IsWebUser As Boolean? = Nothing Implements IFields.IsWebUser
        ''' <summary>
        ''' The Prev properties also start as Nothing, and nothing in this class writes them
        ''' afterwards.
        ''' </summary>
        Public Property PrevDBUserID() As Integer? = Nothing Implements IFields.PrevDBUserID
        Public Property PrevEmailAddress As String = Nothing Implements IFields.PrevEmailAddress

#End Region

#Region "Editor Fields"

        Public Property DisplayNameTextBox_Label As Label Implements IFields.DisplayNameTextBox_Label
        Public Property DisplayNameTextBox As NonMaskedTextBox Implements IFields.DisplayNameTextBox
        Public Property EmailAddressTextBox_Label As Label Implements IFields.EmailAddressTextBox_Label
        Public Property EmailAddressTextBox As NonMaskedTextBox Implements IFields.EmailAddressTextBox
        Public Property IsActiveCheckBox_Label As Label Implements IFields.IsActiveCheckBox_Label
        Public Property IsActiveCheckBox As CheckBox Implements IFields.IsActiveCheckBox
        Public Property IsTestSystemUserCheckBox_Label As Label Implements IFields.IsTestSystemUserCheckBox_Label
        Public Property IsTestSystemUserCheckBox As CheckBox Implements IFields.IsTestSystemUserCheckBox
        Public Property OfficePhoneTextBox_Label As Label Implements IFields.OfficePhoneTextBox_Label
        Public Property OfficePhoneTextBox As NonMaskedTextBox Implements IFields.OfficePhoneTextBox
        Public Property TeamRoleIDComboBox_Label As Label Implements IFields.TeamRoleIDComboBox_Label
        Public Property TeamRoleIDComboBox As ComboBox Implements IFields.TeamRoleIDComboBox
        Public Property UserInitialsTextBox_Label As Label Implements IFields.UserInitialsTextBox_Label
        Public Property UserInitialsTextBox As NonMaskedTextBox Implements IFields.UserInitialsTextBox
        Public Property UserNameTextBox_Label As Label Implements IFields.UserNameTextBox_Label
        Public Property UserNameTextBox As NonMaskedTextBox Implements IFields.UserNameTextBox
        Public Property UserRoleIDComboBox_Label As Label Implements IFields.UserRoleIDComboBox_Label
        Public Property UserRoleIDComboBox As ComboBox Implements IFields.UserRoleIDComboBox
        Public Property UserSignatureTextBox_Label As Label Implements IFields.UserSignatureTextBox_Label
        Public Property UserSignatureTextBox As NonMaskedTextBox Implements IFields.UserSignatureTextBox

#End Region

        Public Sub New(configuration As Configuration)
            _cfg = configuration

#Region "Main Header Fields"

            ' Both header labels take fonts from StyleHelper.GetFont at sizes 14 and 12 with the
            ' same two False arguments. Only the title gets a caption here, so the subtitle starts
            ' without one.
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "User"
                }
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
                }

#End Region

#Region "Main Fields"

            ' Close gets no SecurityGroup. Save and Delete are marked IsDataAction and put in the
            ' Admin group. All three share a height of 29 and DefaultTabStop False.
            MainCancelButton = New Button With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            MainSaveButton =
                New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Admin"
            MainDeleteButton =
                New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
            MainDeleteButton.ControlPermissions.SecurityGroup = "Admin"

#End Region

#Region "Editor Fields"

            ' Each editor control follows one pattern: its Name equals its property name, its
            ' height is 23, and its ControlPermissions get a security group plus the
            ' EnableOrVisible design type. Its label gets only the group. When renaming a
            ' property, change the Name string with it.
            DisplayNameTextBox = New NonMaskedTextBox With {.Name = "DisplayNameTextBox", .IsRequired = True, .MaxLength = 30, .Height = 23}
            With DisplayNameTextBox
                .ControlPermissions.SecurityGroup = "Admin"
                .ControlPermissions.DesignPermissionType = PermissionType.EnableOrVisible
            End With
            ' A trailing asterisk in a caption marks exactly the controls built with IsRequired
            ' True: display name, email, initials, username and user role. Change the flag and the
            ' caption together.
            DisplayNameTextBox_Label = New Label With {.Caption = "Display Name: *"}
            DisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
            ' MaxLength differs per field: 30 for display name, 100 for email, 50 for phone, 4 for
            ' initials and 25 for username.
            EmailAddressTextBox = New NonMaskedTextBox With {.Name = "EmailAddressTextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
            With EmailAddressTextBox
                .ControlPermissions.SecurityGroup = "Admin"
                .ControlPermissions.DesignPermissionType = PermissionType.EnableOrVisible
            End With
            EmailAddressTextBox_Label = New Label With {.Caption = "Email Address: *"}
            EmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
            ' Neither check box sets IsRequired, and their captions carry no asterisk.
            IsActiveCheckBox = New CheckBox With {.Name = "IsActiveCheckBox", .Height = 23}
            With IsActiveCheckBox
                .ControlPermissions.SecurityGroup = "Admin"
                .ControlPermissions.DesignPermissionType = PermissionType.EnableOrVisible
            End With
            IsActiveCheckBox_Label = New Label With {.Caption = "Active?:"}
            IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Admin"
            ' The test system user check box and its label use the System group instead of Admin.
            ' They are the only editor pair here that does so.
            IsTestSystemUserCheckBox = New CheckBox With {.Name = "IsTestSystemUserCheckBox", .Height = 23}
            With IsTestSystemUserCheckBox
                .ControlPermissions.SecurityGroup = "System"
                .ControlPermissions.DesignPermissionType = PermissionType.EnableOrVisible
            End With
            IsTestSystemUserCheckBox_Label = New Label With {.Caption = "Test System User?:"}
            IsTestSystemUserCheckBox_Label.ControlPermissions.SecurityGroup = "System"
            OfficePhoneTextBox = New NonMaskedTextBox With {.Name = "OfficePhoneTextBox", .MaxLength = 50, .Height = 23}
            With OfficePhoneTextBox
                .ControlPermissions.SecurityGroup = "Admin"
                .ControlPermissions.DesignPermissionType = PermissionType.EnableOrVisible
            End With
            OfficePhoneTextBox_Label = New Label With {.Caption = "Office Phone:"}
            OfficePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
            ' TeamRoleIDComboBox is optional, while UserRoleIDComboBox below sets IsRequired. The
            ' constructor loads no items into either.
            TeamRoleIDComboBox = New ComboBox With {.Name = "TeamRoleIDComboBox", .Height = 23}
            With TeamRoleIDComboBox
                .ControlPermissions.SecurityGroup = "Admin"
                .ControlPermissions.DesignPermissionType = PermissionType.EnableOrVisible
            End With
            TeamRoleIDComboBox_Label = New Label With {.Caption = "Team Role:"}
            TeamRoleIDComboBox_Label.ControlPermissions.SecurityGroup = "Admin"
            UserInitialsTextBox = New NonMaskedTextBox With {.Name = "UserInitialsTextBox", .IsRequired = True, .MaxLength = 4, .Height = 23}
            With UserInitialsTextBox
                .ControlPermissions.SecurityGroup = "Admin"
                .ControlPermissions.DesignPermissionType = PermissionType.EnableOrVisible
            End With
            UserInitialsTextBox_Label = New Label With {.Caption = "Initials: *"}
            UserInitialsTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
            UserNameTextBox = New NonMaskedTextBox With {.Name = "UserNameTextBox", .IsRequired = True, .MaxLength = 25, .Height = 23}
            With UserNameTextBox
                .ControlPermissions.SecurityGroup = "Admin"
                .ControlPermissions.DesignPermissionType = PermissionType.EnableOrVisible
            End With
            UserNameTextBox_Label = New Label With {.Caption = "Username: *"}
            UserNameTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
            UserRoleIDComboBox = New ComboBox With {.Name = "UserRoleIDComboBox", .IsRequired = True, .Height = 23}
            With UserRoleIDComboBox
                .ControlPermissions.SecurityGroup = "Admin"
                .ControlPermissions.DesignPermissionType = PermissionType.EnableOrVisible
            End With
            UserRoleIDComboBox_Label = New Label With {.Caption = "User Role: *"}
            UserRoleIDComboBox_Label.ControlPermissions.SecurityGroup = "Admin"
            ' The signature box is multi-line but keeps the 23 height used by the single-line
            ' boxes. This constructor sets no MaxLength for it.
            UserSignatureTextBox =
                New NonMaskedTextBox With {.Name = "UserSignatureTextBox", .IsMultiLine = True, .Height = 23}
            With UserSignatureTextBox
                .ControlPermissions.SecurityGroup = "Admin"
                .ControlPermissions.DesignPermissionType = PermissionType.EnableOrVisible
            End With
            UserSignatureTextBox_Label = New Label With {.Caption = "Quote Signature:"}
            UserSignatureTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

#End Region

        End Sub
    End Class

End Namespace
