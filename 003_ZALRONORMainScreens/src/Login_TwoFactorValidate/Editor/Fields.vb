' Builds the control set and default values for a screen where the user enters an access code and
' can tick a box to trust the device. The constructor builds header labels, Close and Save
' buttons, the code text box and the trust checkbox, and assigns security groups to the Save
' button and the input controls. Fields also carries plain screen-value properties.
' SpawnParameters holds the same-named values behind setters that raise HasSpawnCallValue whenever
' a meaningful value is assigned, so a caller can tell whether any spawn value was supplied.
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.CheckBoxes

Namespace Login_TwoFactorValidate.Editor
    Public Class Fields
        Implements IFields
        ''' <summary>
        ''' Stored from the constructor but not read anywhere in this class.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Every control property is built here except HeaderPanelUserInfoLabel, which stays
        ''' Nothing after construction.
        ''' </summary>
        Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Access Code"}
            ' The subtitle is created with a yellow font but no caption, unlike the title.
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow}

            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' Only Save is flagged as a data action, and neither button is a default tab stop.
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

            ' Save is tied to a security group while Close gets none, so Close is not gated by
            ' these permissions.
            MainSaveButton.ControlPermissions.SecurityGroup = "Universal Full Access"

            AccessCodeTextBox = New NonMaskedTextBox With {.Name = "AccessCodeTextBox", .IsRequired = True, .Height = 23}
            AccessCodeTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
            ' The code box and the trust checkbox both set Hidden as their design permission type
            ' on top of the shared security group.
            AccessCodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            AccessCodeTextBox_Label = New Label With {.Caption = "Code: *"}
            AccessCodeTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

            IsTrustDeviceCheckBox = New CheckBox With {.Name = "IsTrustDeviceCheckBox", .Height = 23}
            IsTrustDeviceCheckBox.ControlPermissions.SecurityGroup = "Universal Full Access"
            IsTrustDeviceCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            IsTrustDeviceCheckBox_Label = New Label With {.Caption = "Trust this device for 7 days?:"}
            IsTrustDeviceCheckBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

            ' Both top text labels start with empty captions.
            TopText1_Label = New Label With {.Caption = ""}
            TopText2_Label = New Label With {.Caption = ""}
        End Sub

        'IFields
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' The screen ID is the only IFields property here with a non-Nothing default.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5947 Implements IFields.AppScreenID
        Public Property MainSaveButton As Button Implements IFields.MainSaveButton
        Public Property MainCancelButton As Button Implements IFields.MainCancelButton

        'screen controls
        Public Property CompositeUserName As String = Nothing
        ''' <summary>
        ''' These screen values all start as Nothing and have no setter logic, so assigning them
        ''' raises no flag, unlike the matching SpawnParameters properties.
        ''' </summary>
        Public Property IsAppSetupTextVisible As Boolean? = Nothing
        Public Property MaskedEmailAddress As String = Nothing
        Public Property SecurityWebServiceURL As String = Nothing
        Public Property TwoFactorExpiryDays As Integer? = Nothing
        Public Property TwoFactorTypeID As Integer? = Nothing

        Public Property TopText1_Label As Label
        Public Property TopText2_Label As Label
        Public Property AccessCodeTextBox_Label As Label
        Public Property AccessCodeTextBox As NonMaskedTextBox
        Public Property IsTrustDeviceCheckBox_Label As Label
        Public Property IsTrustDeviceCheckBox As CheckBox


    End Class

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Private _CompositeUserName As String = Nothing
        ''' <summary>
        ''' Defaults to False rather than Nothing, so the getter returns False when the property was
        ''' never set.
        ''' </summary>
        Private _IsAppSetupTextVisible As Boolean? = False
        Private _MaskedEmailAddress As String = Nothing
        Private _SecurityWebServiceURL As String = Nothing
        Private _TwoFactorExpiryDays As Integer? = Nothing
        Private _TwoFactorTypeID As Integer? = Nothing

        ' keep track if any values have been assigned to any of the class properties.
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' No code in this class reads or writes this flag.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False

        Public Property CompositeUserName As String
            Get
                Return _CompositeUserName
            End Get
            Set(value As String)
                _CompositeUserName = value
                ' Any non-Nothing string raises the flag, and assigning Nothing stores Nothing
                ' without lowering it.
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property
        Public Property IsAppSetupTextVisible As Boolean?
            Get
                Return _IsAppSetupTextVisible
            End Get
            Set(value As Boolean?)
                _IsAppSetupTextVisible = value
                ' Only a real True counts. Setting False or Nothing stores the value but leaves
                ' the flag as it was, so a False alone never marks a spawn value.
                If value.HasValue AndAlso value.Value Then HasSpawnCallValue = True
            End Set
        End Property
        Public Property MaskedEmailAddress As String
            Get
                Return _MaskedEmailAddress
            End Get
            Set(value As String)
                _MaskedEmailAddress = value
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property
        Public Property SecurityWebServiceURL As String
            Get
                Return _SecurityWebServiceURL
            End Get
            Set(value As String)
                _SecurityWebServiceURL = value
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property
        Public Property TwoFactorExpiryDays As Integer?
            Get
                Return _TwoFactorExpiryDays
            End Get
            Set(value As Integer?)
                _TwoFactorExpiryDays = value
                ' Any value raises the flag, including 0 or a negative number. Only Nothing leaves
                ' it unchanged.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property
        Public Property TwoFactorTypeID As Integer?
            Get
                Return _TwoFactorTypeID
            End Get
            Set(value As Integer?)
                _TwoFactorTypeID = value
                ' Same rule as the expiry days: any value, zero included, raises the flag.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property
    End Class

End Namespace
