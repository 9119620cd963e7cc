Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Security

Namespace Stocktake.Editor
    ''' <summary>
    ''' The controls of the add-stocktake dialog: the location and stocktake type combos and the
    ''' Close and Save buttons, in the "Stocktakes" security group.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' This is ReadOnly, so it is set only once, in the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            ' The title gets its caption here. The subtitle below is created with a font and
            ' colour but no caption.
            HeaderPanelTitleLabel = New Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0!, False, False),
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Add Stocktake"}

            HeaderPanelSubTitleLabel = New Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0!, False, False),
                .ForeColor = System.Drawing.Color.Yellow}

            ' Close is given no security group. Save, both combos and both combo labels are placed
            ' in the "Stocktakes" group, so renaming that group means changing each of those
            ' literals.
            MainCancelButton = New Button With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}

            ' Only Save is flagged IsDataAction. Both buttons are 29 high, the same as the field
            ' rows in View.GetMainPanel.
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Stocktakes"

            ' Both combos are IsRequired, matching the asterisk in their label captions. Their
            ' Name strings repeat the property names. At 23 high, each fits a 29-pixel row after
            ' the 6-pixel bottom padding in AddFieldRow.
            LocationIDComboBox = New ComboBox With {.Name = "LocationIDComboBox", .IsRequired = True, .Height = 23}
            LocationIDComboBox.ControlPermissions.SecurityGroup = "Stocktakes"
            ' Only the combos get DesignPermissionType Edit. Their labels get the security group
            ' alone.
            LocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            LocationIDComboBox_Label = New Label With {.Caption = "Location: *"}
            LocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stocktakes"

            StocktakeTypeIDComboBox = New ComboBox With {.Name = "StocktakeTypeIDComboBox", .IsRequired = True, .Height = 23}
            StocktakeTypeIDComboBox.ControlPermissions.SecurityGroup = "Stocktakes"
            StocktakeTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            StocktakeTypeIDComboBox_Label = New Label With {.Caption = "Stocktake Type: *"}
            StocktakeTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Stocktakes"
        End Sub

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        ''' <summary>
        ''' Nothing in add mode; holds the new stocktake's ID once Main_Save succeeds.
        ''' </summary>
        Public Property StocktakeID As Integer? = Nothing

        ''' <summary>
        ''' Each combo has a matching _Label property, and View.AddFieldRow puts that label in a
        ''' 150-pixel cell to the left of its combo.
        ''' </summary>
        Public Property LocationIDComboBox_Label As Label
        Public Property LocationIDComboBox As ComboBox
        Public Property StocktakeTypeIDComboBox_Label As Label
        Public Property StocktakeTypeIDComboBox As ComboBox

    End Class
End Namespace
