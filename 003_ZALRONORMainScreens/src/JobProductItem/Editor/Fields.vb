' Builds and holds the controls and values for an editor screen for a single job product kit item.
' The constructor creates the header labels, the Close, Save and Delete buttons, a required
' decimal quantity box and a product option combo box, each with its caption and size. It assigns
' the Save and Delete buttons, both inputs and their labels to one shared security group. The
' plain value properties start as Nothing.
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Namespace JobProductItem.Editor
    Public Class Fields
        Implements IFields
        ''' <summary>
        ''' Stored once from the constructor and never reassigned.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

        ''' <summary>
        ''' The constructor does not create this label, so it is Nothing after construction.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Starts with a fixed screen number, unlike the other nullable values, which start as
        ''' Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 2352 Implements IFields.AppScreenID


        Public Property MainSaveButton As Button Implements IFields.MainSaveButton
        Public Property MainCancelButton As Button Implements IFields.MainCancelButton
        Public Property MainDeleteButton As Button Implements IFields.MainDeleteButton

        ' Field properties
        Public Property JobProductItemID As Integer? = Nothing Implements IFields.JobProductItemID

        Public Property IsNotCurrent As Boolean? = Nothing Implements IFields.IsNotCurrent

        Public Property ItemQtyTextBox_Label As Label Implements IFields.ItemQtyTextBox_Label
        Public Property ItemQtyTextBox As MaskedNumericTextBox(Of Decimal) Implements IFields.ItemQtyTextBox
        Public Property ProductOptionIDComboBox_Label As Label Implements IFields.ProductOptionIDComboBox_Label
        Public Property ProductOptionIDComboBox As ComboBox Implements IFields.ProductOptionIDComboBox
        Public Property HasOpenProductionList As Boolean? = Nothing Implements IFields.HasOpenProductionList


        Public Property JobProductID As Integer? = Nothing Implements IFields.JobProductID
        Public Property ProductFullName As String = Nothing Implements IFields.ProductFullName
        Public Property ProductID As Integer? = Nothing Implements IFields.ProductID

        Public Sub New(configuration As Configuration)
            _cfg = configuration


            ' The title gets a fixed caption, but the subtitle has none here; only its font and
            ' colour are set, so its text must be assigned later.
            HeaderPanelTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Job Product Kit Item"
            }
            HeaderPanelSubTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' Unlike Save and Delete, Close is not marked as a data action and gets no security
            ' group, so those permissions do not govern it.
            MainCancelButton = New Button With {
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }
            MainSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' Save and Delete join the same security group as the field controls, so permissions
            ' for that group govern both actions and inputs.
            MainSaveButton.ControlPermissions.SecurityGroup = "Bill of Materials"
            MainDeleteButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Delete",
                .Height = 29,
                .DefaultTabStop = False
            }
            MainDeleteButton.ControlPermissions.SecurityGroup = "Bill of Materials"
            ' IsRequired means an entry is needed, while MinValue zero keeps zero itself inside
            ' the allowed range, up to the stated maximum.
            ItemQtyTextBox = New MaskedNumericTextBox(Of Decimal)() With {
                .Name = "ItemQtyTextBox",
                .IsRequired = True,
                .MinValue = Decimal.Zero,
                .MaxValue = 100000000000D,
                .FormatString = "g",
                .Height = 23
            }
            ItemQtyTextBox.ControlPermissions.SecurityGroup = "Bill of Materials"
            ' Only the two input controls receive an Editable design permission type; labels and
            ' buttons get just the security group.
            ItemQtyTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            ' The asterisk in the caption matches the IsRequired setting on the quantity box.
            ItemQtyTextBox_Label = New Label() With {
            .Caption = "Quantity Required: *"
            }
            ItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Bill of Materials"
            ' Not marked required, which fits its label having no asterisk.
            ProductOptionIDComboBox = New ComboBox() With {
                .Name = "ProductOptionIDComboBox",
                .Height = 23
            }
            ProductOptionIDComboBox.ControlPermissions.SecurityGroup = "Bill of Materials"
            ProductOptionIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            ProductOptionIDComboBox_Label = New Label() With {
            .Caption = "Product Option:"
            }
            ProductOptionIDComboBox_Label.ControlPermissions.SecurityGroup = "Bill of Materials"
        End Sub

    End Class


End Namespace
