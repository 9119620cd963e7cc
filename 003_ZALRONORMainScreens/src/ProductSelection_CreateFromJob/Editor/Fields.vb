' Builds the controls for a screen captioned "Generate Product Kit from BOM" and exposes them as
' properties. The constructor creates and styles header labels, Close and Save buttons, two combo
' boxes for client and end user, and a required product kit name text box. Each input gets a
' caption label, and most controls are tagged with the "Products" security group. The class also
' carries the header, button and screen id members required by IFields, plus nullable ProductID
' and JobID values that start as Nothing.
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace ProductSelection_CreateFromJob.Editor
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Assigned once from the constructor argument and read-only after that.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region " Constructor- PKEY Field List "
        ''' <summary>
        ''' All controls are created here rather than lazily, so each property this constructor
        ''' assigns is non-null as soon as the object exists.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' Set Button Properties
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White, .Caption = "Generate Product Kit from BOM"}

            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Drawing.Color.Yellow}

            ' Close gets neither the IsDataAction flag nor a security group, unlike Save below.
            MainCancelButton = New Button With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}

            ' Save is marked as a data action and tied to the Products security group, while Close
            ' is not.
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Products"

            ClientIDComboBox = New ComboBox With {.Name = "ClientIDComboBox", .Height = 23}
            ClientIDComboBox.ControlPermissions.SecurityGroup = "Products"
            ' Input controls also get the OFFLIMITS design permission type, while their caption
            ' labels get only the security group.
            ClientIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.OFFLIMITS

            ClientIDComboBox_Label = New Label With {.Caption = "Client:"}
            ClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Products"


            EndClientIDComboBox = New ComboBox With {.Name = "EndClientIDComboBox", .Height = 23}
            EndClientIDComboBox.ControlPermissions.SecurityGroup = "Products"
            EndClientIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.OFFLIMITS

            EndClientIDComboBox_Label = New Label With {.Caption = "End User:"}
            EndClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Products"


            ' The name is required and capped at 50 characters; a longer entry is limited by
            ' MaxLength.
            NewProductNameTextBox = New NonMaskedTextBox With {.Name = "NewProductNameTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
            NewProductNameTextBox.ControlPermissions.SecurityGroup = "Products"
            NewProductNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.OFFLIMITS

            ' The asterisk in this caption matches the IsRequired flag on the text box above.
            NewProductNameTextBox_Label = New Label With {.Caption = "Product Kit Name: *"}
            NewProductNameTextBox_Label.ControlPermissions.SecurityGroup = "Products"

        End Sub
#End Region

#Region "Properties "
        Public Property HeaderPanelTitleLabel As Label _
            Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label _
            Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label _
            Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Every instance defaults to the same screen id through the property initializer unless a
        ''' caller overwrites it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 2370 _
            Implements IFields.AppScreenID
        Public Property MainSaveButton As Button _
            Implements IFields.MainSaveButton
        Public Property MainCancelButton As Button _
            Implements IFields.MainCancelButton
#End Region

#Region "Fields "
        ''' <summary>
        ''' ProductID and JobID are plain nullable values outside IFields, and both start as
        ''' Nothing.
        ''' </summary>
        Public Property ProductID As Integer? = Nothing


        Public Property JobID As Integer? = Nothing


        Public Property ClientIDComboBox_Label As Label
        Public Property ClientIDComboBox As ComboBox

        Public Property EndClientIDComboBox_Label As Label
        Public Property EndClientIDComboBox As ComboBox


        Public Property NewProductNameTextBox_Label As Label
        Public Property NewProductNameTextBox As NonMaskedTextBox

#End Region

    End Class
End Namespace
