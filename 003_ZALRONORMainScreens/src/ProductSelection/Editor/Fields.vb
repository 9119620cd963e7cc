' Builds the controls for an editor screen titled Copy Product Kit: header labels, Close and Save
' buttons, client and end-user combo boxes, and a required text box for the new name. The
' constructor creates these once and exposes them as properties. The properties above the
' custom-properties marker satisfy IFields, and the rest belong to this screen alone. Save, the
' two combo boxes, the text box and their labels are all put in the Products security group. The
' header labels and the Close button get no group.
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace ProductSelection.Editor

    ' Ensure Spawn Variables are explicitly defined if there are any immediate Validation/Popups on spawning.

    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration
        Sub New(configuration As Configuration)

            ' Explicitly Set Spawn Variables (Table Key)
            AppScreenID = 2290
            ' Nothing here means the screen spawns with no product key.
            ProductID = Nothing


            _cfg = configuration


            ' Header Panel Title
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White, .Caption = "Copy Product Kit"}
            ' The subtitle gets no caption here, so it starts empty, unlike the fixed title above.
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Drawing.Color.Yellow}

            ' Main Save/Cancel Buttons
            MainCancelButton = New Button With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' Only Save is flagged as a data action, and neither button takes a default tab stop.
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            ' Save gets a security group but no design permission type, unlike the input controls
            ' below.
            MainSaveButton.ControlPermissions.SecurityGroup = "Products"

            ' Combo Boxes
            ClientIDComboBox = New ComboBox With {.Name = "ClientIDComboBox", .Height = 23}
            ' Each input control pairs the Products group with the Filter permission type, while
            ' its label gets only the group.
            ClientIDComboBox.ControlPermissions.SecurityGroup = "Products" : ClientIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Filter
            ClientIDComboBox_Label = New Label With {.Caption = "Client:"}
            ClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Products"

            EndClientIDComboBox = New ComboBox With {.Name = "EndClientIDComboBox", .Height = 23}
            EndClientIDComboBox.ControlPermissions.SecurityGroup = "Products" : EndClientIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Filter
            EndClientIDComboBox_Label = New Label With {.Caption = "End User:"}
            EndClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Products"


            ' Text Boxes
            NewProductNameTextBox = New NonMaskedTextBox With {.Name = "NewProductNameTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
            NewProductNameTextBox.ControlPermissions.SecurityGroup = "Products" : NewProductNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Filter
            ' The asterisk in the caption matches IsRequired on the text box above, and MaxLength
            ' caps the name at 50 characters.
            NewProductNameTextBox_Label = New Label With {.Caption = "Product Kit Name: *"}
            NewProductNameTextBox_Label.ControlPermissions.SecurityGroup = "Products"


        End Sub

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' The constructor leaves this label unassigned, so it is Nothing right after construction.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Nullable so the key can be absent, though the constructor fixes it to 2290.
        ''' </summary>
        Public Property AppScreenID As Integer? Implements IFields.AppScreenID
        Public Property MainSaveButton As Button Implements IFields.MainSaveButton
        Public Property MainCancelButton As Button Implements IFields.MainCancelButton
        Public Property ProductID As Integer? Implements IFields.ProductID


        ' *** CUSTOM PROPERTIES HERE *** --------------------------------------------------------------------------------

        Public Property ClientIDComboBox_Label As Label
        Public Property ClientIDComboBox As ComboBox

        Public Property EndClientIDComboBox_Label As Label
        Public Property EndClientIDComboBox As ComboBox

        Public Property NewProductNameTextBox_Label As Label
        Public Property NewProductNameTextBox As NonMaskedTextBox

    End Class

End Namespace
