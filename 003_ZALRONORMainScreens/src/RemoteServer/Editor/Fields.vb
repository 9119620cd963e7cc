' Builds the controls for an editor screen that edits remote server settings and exposes them as
' properties, so a screen layout can place them and read or write their values. The constructor
' creates the header labels, a Close and a Save button, and one input control plus one caption
' label for each setting. It sets input limits (required flag, maximum length, numeric range),
' then puts every control it builds into the "System" security group. Input controls also get an
' Edit design permission; labels and buttons do not. Members declared with Implements IFields form
' the shared screen contract, and the remaining properties are specific to this editor.
Imports ZALRONOR.Common

Namespace RemoteServer.Editor
''' <summary>
''' Holds controls and a few screen values, but no event handlers or data-access logic.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Set once from the constructor argument; ReadOnly stops any later reassignment.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Each control is created with New before its With .ControlPermissions block runs, because
    ''' that block reads a property of the new instance. Moving a permission block above its New
    ''' line would fail at run time.
    ''' </summary>
    Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        ' The title has a fixed "Remote Server" caption at font size 14. The subtitle uses size 12
        ' in yellow and starts with no caption.
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Drawing.Color.White, .Caption = "Remote Server"}
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12), .ForeColor = Drawing.Color.Yellow}

        ' Both buttons have DefaultTabStop False. Only Save is marked as a data action and placed
        ' in a security group; Close has no ControlPermissions set here.
        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        With MainSaveButton
            With .ControlPermissions
                .SecurityGroup = "System"
            End With
        End With

        ' Each label caption ends in " *" exactly when its input has IsRequired = True: Name,
        ' Port, Server, Server Type and Username. If you change IsRequired on a field, update its
        ' caption so the asterisk still matches.
        AdminNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "AdminNameTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
        With AdminNameTextBox
            With .ControlPermissions
                .SecurityGroup = "System"
                ' Inputs get DesignPermissionType Edit; their labels below get only the security
                ' group, so the two are configured differently for permission handling.
                .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            End With
        End With
        AdminNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Name: *"}
        With AdminNameTextBox_Label
            With .ControlPermissions
                .SecurityGroup = "System"
            End With
        End With

        DisplayNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DisplayNameTextBox", .MaxLength = 50, .Height = 23}
        With DisplayNameTextBox
            With .ControlPermissions
                .SecurityGroup = "System"
                .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            End With
        End With
        DisplayNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Display Name:"}
        With DisplayNameTextBox_Label
            With .ControlPermissions
                .SecurityGroup = "System"
            End With
        End With

        ' This is the only NonMaskedTextBox here without a MaxLength, so its length limit is
        ' whatever the control defaults to. IsMultiLine is set, but Height stays 23 like the
        ' single-line boxes.
        EmailSignatureTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "EmailSignatureTextBox", .IsMultiLine = True, .Height = 23}
        With EmailSignatureTextBox
            With .ControlPermissions
                .SecurityGroup = "System"
                .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            End With
        End With
        EmailSignatureTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Email Signature:"}
        With EmailSignatureTextBox_Label
            With .ControlPermissions
                .SecurityGroup = "System"
            End With
        End With

        ' The check box has no IsRequired setting, because an unchecked box is still a valid
        ' value.
        IsSecureCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsSecureCheckBox", .Height = 23}
        With IsSecureCheckBox
            With .ControlPermissions
                .SecurityGroup = "System"
                .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            End With
        End With
        IsSecureCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Secure?:"}
        With IsSecureCheckBox_Label
            With .ControlPermissions
                .SecurityGroup = "System"
            End With
        End With

        ' IsPassword masks the typed characters. Its 255 limit is the largest MaxLength on this
        ' screen.
        LoginPasswordTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "LoginPasswordTextBox", .MaxLength = 255, .IsPassword = True, .Height = 23}
        With LoginPasswordTextBox
            With .ControlPermissions
                .SecurityGroup = "System"
                .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            End With
        End With
        LoginPasswordTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Password:"}
        With LoginPasswordTextBox_Label
            With .ControlPermissions
                .SecurityGroup = "System"
            End With
        End With

        ' The range is given as Decimal literals (0D, 2000000000D) even though the control is
        ' typed Of Integer. The upper bound of 2,000,000,000 still fits under Integer.MaxValue
        ' (2,147,483,647). The .NET format "n0" adds group separators and no decimals, so 8080
        ' displays as "8,080" in an en-US culture.
        PortTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "PortTextBox", .IsRequired = True, .MinValue = 0D, .MaxValue = 2000000000D, .FormatString = "n0", .Height = 23}
        With PortTextBox
            With .ControlPermissions
                .SecurityGroup = "System"
                .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            End With
        End With
        PortTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Port: *"}
        With PortTextBox_Label
            With .ControlPermissions
                .SecurityGroup = "System"
            End With
        End With

        ' Root Folder allows 100 characters, while the UNC Root Folder below allows only 60.
        RootFolderTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "RootFolderTextBox", .MaxLength = 100, .Height = 23}
        With RootFolderTextBox
            With .ControlPermissions
                .SecurityGroup = "System"
                .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            End With
        End With
        RootFolderTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Root Folder:"}
        With RootFolderTextBox_Label
            With .ControlPermissions
                .SecurityGroup = "System"
            End With
        End With

        ' Server shares the 100-character limit with Root Folder and is required.
        ServerNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ServerNameTextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
        With ServerNameTextBox
            With .ControlPermissions
                .SecurityGroup = "System"
                .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            End With
        End With
        ServerNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Server: *"}
        With ServerNameTextBox_Label
            With .ControlPermissions
                .SecurityGroup = "System"
            End With
        End With

        ' The combo box is required but gets no items in this constructor. Its choices must be
        ' loaded before a user can pick one.
        ServerTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ServerTypeIDComboBox", .IsRequired = True, .Height = 23}
        With ServerTypeIDComboBox
            With .ControlPermissions
                .SecurityGroup = "System"
                .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            End With
        End With
        ServerTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Server Type: *"}
        With ServerTypeIDComboBox_Label
            With .ControlPermissions
                .SecurityGroup = "System"
            End With
        End With

        ' Optional field: no IsRequired, and its caption has no asterisk.
        UNCFolderTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "UNCFolderTextBox", .MaxLength = 60, .Height = 23}
        With UNCFolderTextBox
            With .ControlPermissions
                .SecurityGroup = "System"
                .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            End With
        End With
        UNCFolderTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "UNC Root Folder:"}
        With UNCFolderTextBox_Label
            With .ControlPermissions
                .SecurityGroup = "System"
            End With
        End With

        ' Username is required with a 50-character limit, the same as Name.
        UserNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "UserNameTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
        With UserNameTextBox
            With .ControlPermissions
                .SecurityGroup = "System"
                .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            End With
        End With
        UserNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Username: *"}
        With UserNameTextBox_Label
            With .ControlPermissions
                .SecurityGroup = "System"
            End With
        End With
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Properties marked Implements IFields are reached through the interface. The rest of the
    ''' properties are visible only through the Fields type.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor never assigns this label, so it stays Nothing until a caller sets it. Check
    ''' for Nothing before using it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' The initializer runs when the object is created, before the constructor's own statements.
    ''' Nullable Integer lets a caller clear the value.
    ''' </summary>
    Public Property AppScreenID As Integer? = 1152 Implements IFields.AppScreenID
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainSaveButton
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainCancelButton

    ''' <summary>
    ''' Starts as Nothing and is not part of IFields. Nothing in this class assigns it after
    ''' construction.
    ''' </summary>
    Public Property RemoteServerID As Integer? = Nothing

    ''' <summary>
    ''' All these setters are public. Replacing a control after construction discards the limits and
    ''' permissions the constructor applied to it, so any replacement must be configured again.
    ''' </summary>
    Public Property AdminNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property AdminNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property DisplayNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property DisplayNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property EmailSignatureTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property EmailSignatureTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property IsSecureCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property IsSecureCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
    Public Property LoginPasswordTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property LoginPasswordTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property PortTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property PortTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property RootFolderTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property RootFolderTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ServerNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ServerNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ServerTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ServerTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property UNCFolderTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property UNCFolderTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property UserNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property UserNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
#End Region

End Class
End Namespace
