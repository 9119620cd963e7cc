Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.UI.Screens.Utility
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.License
Imports RalnoRo.WinForms.Utilities
Imports RalnoRo.WinForms.Controls.Base

Namespace JobProduct.Editor

''' <summary>
''' Holds the screen's controls and values. Every control with permissions uses the "Bill of
''' Materials" security group, so one group setting governs the whole screen.
''' </summary>
Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The three header labels are exposed through IFields so that code outside this class can
    ''' place them; only the title and subtitle labels are built in the constructor.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor never assigns this label, so it stays Nothing until some other code sets it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Builds every control the screen shows and gives each one its permission settings; the
    ''' configuration is only stored in _cfg here.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title gets a fixed caption and a 14-point font. The subtitle gets a 12-point yellow
        ' font but no caption, so it shows blank until a caption is assigned elsewhere.
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Add BOM Item or Kit"}
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow}

        ' MainCancelButton and MainSaveButton are assigned here even though they are declared
        ' below the constructor; auto-properties exist before the constructor body runs, so their
        ' declaration order does not matter.
        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        ' Only the save button gets the security group. The close button has no ControlPermissions
        ' set here, so the group setting does not reach it.
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "Bill of Materials"
        ' Main_PreSave enforces this range: 0 to 100000000000.
        ItemQtyTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)() With {
            .Name = "ItemQtyTextBox",
            .IsRequired = True,
            .MinValue = 0,
            .MaxValue = 100000000000D,
            .FormatString = "g",
            .Height = 23}
        Me.ItemQtyTextBox.ControlPermissions.SecurityGroup = "Bill of Materials"
        ' Each of the four input controls gets the Design permission type as well as the group;
        ' their labels get the group only.
        Me.ItemQtyTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Design
        ' The asterisk marks a field whose control is IsRequired; product type and product option
        ' carry no asterisk and are not required.
        Me.ItemQtyTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With
           {
               .Caption = $"Quantity Required: *"
           }
        Me.ItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Bill of Materials"

        ' The product type, product and product option combos are created with no items added
        ' here, so their lists must be filled by other code before a user can pick anything.
        ProductTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ProductTypeIDComboBox", .Height = 23}
        Me.ProductTypeIDComboBox.ControlPermissions.SecurityGroup = "Bill of Materials"
        Me.ProductTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Design
        Me.ProductTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With
           {
               .Caption = $"Product Type:"
           }
        Me.ProductTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Bill of Materials"

        ' The only required combo; a line can be saved without a product type or product option.
        ProductIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ProductIDComboBox", .IsRequired = True, .Height = 23}
        Me.ProductIDComboBox.ControlPermissions.SecurityGroup = "Bill of Materials"
        Me.ProductIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Design
        Me.ProductIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With
           {
               .Caption = $"Product: *"
           }
        Me.ProductIDComboBox_Label.ControlPermissions.SecurityGroup = "Bill of Materials"

        ProductOptionIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ProductOptionIDComboBox", .Height = 23}
        Me.ProductOptionIDComboBox.ControlPermissions.SecurityGroup = "Bill of Materials"
        Me.ProductOptionIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Design
        Me.ProductOptionIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With
           {
               .Caption = $"Product Option:"
           }
        Me.ProductOptionIDComboBox_Label.ControlPermissions.SecurityGroup = "Bill of Materials"

    End Sub

    ''' <summary>
    ''' The property initializer runs before the constructor body, so AppScreenID already holds 2353
    ''' when the controls are built; because it is nullable, callers may also set it to Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 2353 Implements IFields.AppScreenID
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainSaveButton
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainCancelButton

    ''' <summary>
    ''' JobProductID is Nothing for a new line until Main_Save assigns the returned ID.
    ''' </summary>
    Public Property JobID As Integer? = Nothing
    Public Property JobProductID As Integer? = Nothing
    ''' <summary>
    ''' Nothing in this class sets JobID, JobProductID or ProductName; they start as Nothing and are
    ''' filled by whoever holds the Fields instance.
    ''' </summary>
    Public Property ProductName As String = Nothing

    ''' <summary>
    ''' Each input control is paired with a label property that has the control's name plus the
    ''' _Label suffix.
    ''' </summary>
    Public Property ItemQtyTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The value type is Decimal, so a fractional quantity such as 2.5 is accepted, as long as it
    ''' lies between MinValue 0 and MaxValue 100000000000.
    ''' </summary>
    Public Property ItemQtyTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

    Public Property ProductTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ProductTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    Public Property ProductIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ProductIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    Public Property ProductOptionIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ProductOptionIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

End Class

End Namespace
