' Builds and holds the controls for a purchase order line editor screen: header labels,
' Close/Save/Delete buttons, and numeric text boxes and combo boxes, each paired with a caption
' label. All controls are created in the constructor and exposed as properties. Header labels,
' buttons and the screen ID are reached through IFields, while the field controls are exposed only
' as public properties. Save, Delete and every field control and label get the "Purchasing"
' security group. Each field is marked either Editable or ReadOnly, and plain nullable properties
' hold the line's identifiers and status flags.
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Images
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.DataModels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security


Namespace PurchaseOrderLine.Editor
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Assigned once in the constructor and read-only after that.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Creates controls in a fixed pattern: header labels, then buttons, then for each field the
    ''' control, its security group, its design permission and its caption label.
    ''' </summary>
    Public Sub New(configuration as Configuration)
        _cfg = configuration

        ' The title caption is fixed; the subtitle label gets no caption here, and nothing in this
        ' class copies SubtitleText into it.
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Purchase Order Line"}
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}

        ' Close is the only button with no security group and no IsDataAction flag, unlike Save
        ' and Delete; all three use DefaultTabStop = False.
        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Purchasing"
        MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
        MainDeleteButton.ControlPermissions.SecurityGroup = "Purchasing"

        ' Required, from 0 up to one trillion; "c2" shows currency with two decimals, e.g. 12.5 as
        ' $12.50 under en-US.
        BatchPriceTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "BatchPriceTextBox", .IsRequired = True, .MinValue = 0D, .MaxValue = 1000000000000D, .FormatString = "c2", .Height = 23}
        BatchPriceTextBox.ControlPermissions.SecurityGroup = "Purchasing"
        BatchPriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        BatchPriceTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Batch Price: *"}
        BatchPriceTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

        ' Required, from 0 up to one hundred billion, ten times lower than the batch price cap;
        ' "n0" shows whole numbers with group separators.
        BatchQtyTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "BatchQtyTextBox", .IsRequired = True, .MinValue = 0D, .MaxValue = 100000000000D, .FormatString = "n0", .Height = 23}
        BatchQtyTextBox.ControlPermissions.SecurityGroup = "Purchasing"
        BatchQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        BatchQtyTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Quantity (Batches): *"}
        BatchQtyTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

        ' Read-only, optional and without a MaxValue. "n0" shows no decimals with group
        ' separators, e.g. 1234 as 1,234 under en-US.
        ItemQtyTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "ItemQtyTextBox", .MinValue = 0D, .FormatString = "n0", .Height = 23}
        ' ReadOnly permission here, while the batch fields above are Editable.
        ItemQtyTextBox.ControlPermissions.SecurityGroup = "Purchasing"
        ItemQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.[ReadOnly]
        ItemQtyTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Item Quantity:"}
        ItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

        ' Like the item quantity, this is optional, has no MaxValue and is ReadOnly; its caption
        ' reads "Total Price:" and it uses the same "c2" currency format as the batch price.
        LinePriceTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "LinePriceTextBox", .MinValue = 0D, .FormatString = "c2", .Height = 23}
        LinePriceTextBox.ControlPermissions.SecurityGroup = "Purchasing"
        LinePriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.[ReadOnly]
        LinePriceTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Total Price:"}
        LinePriceTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

        ' Optional selection, with no IsRequired flag and no asterisk in its caption.
        ProductTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ProductTypeIDComboBox", .Height = 23}
        ProductTypeIDComboBox.ControlPermissions.SecurityGroup = "Purchasing"
        ProductTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        ProductTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Product Type:"}
        ProductTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

        ' Plain text box, not a masked numeric one, so the line number is held as text; it is
        ' ReadOnly.
        PurchaseOrderLineNoTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "PurchaseOrderLineNoTextTextBox", .Height = 23}
        PurchaseOrderLineNoTextTextBox.ControlPermissions.SecurityGroup = "Purchasing"
        PurchaseOrderLineNoTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.[ReadOnly]
        PurchaseOrderLineNoTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Line No:"}
        PurchaseOrderLineNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

        ' Required, and its label ends in " *" like the other required fields, so the asterisk in
        ' a caption matches IsRequired = True.
        SupplierProductIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "SupplierProductIDComboBox", .IsRequired = True, .Height = 23}
        SupplierProductIDComboBox.ControlPermissions.SecurityGroup = "Purchasing"
        SupplierProductIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        SupplierProductIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Product: *"}
        SupplierProductIDComboBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

        ' Optional like the product type combo, and Editable.
        ProductOptionIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ProductOptionIDComboBox", .Height = 23}
        ProductOptionIDComboBox.ControlPermissions.SecurityGroup = "Purchasing"
        ProductOptionIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        ProductOptionIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Product Option:"}
        ProductOptionIDComboBox_Label.ControlPermissions.SecurityGroup = "Purchasing"
    End Sub

    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel

    ''' <summary>
    ''' The constructor does not create this label, so it starts as Nothing.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Nullable, with a fixed default value that is in place before the constructor body runs.
    ''' </summary>
    Public Property AppScreenID As Integer? = 2341 Implements IFields.AppScreenID

    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainSaveButton
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainCancelButton
    Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainDeleteButton

    ''' <summary>
    ''' Nothing in this class sets these values. The Boolean? flags can be True, False or Nothing,
    ''' so a caller must handle three states.
    ''' </summary>
    Public Property BatchSize As Integer?
    Public Property Notes As String
    Public Property PurchaseOrderID As Integer?
    Public Property PurchaseOrderLineID As Integer?
    Public Property SubtitleText As String
    Public Property SupplierID As Integer?
    Public Property IsCancelled As Boolean?
    Public Property IsConfirmed As Boolean?
    Public Property IsPending As Boolean?

    ''' <summary>
    ''' Each _Label property holds the caption for the control named before the suffix. These
    ''' controls are not part of IFields, so code that only holds an IFields reference cannot reach
    ''' them.
    ''' </summary>
    Public Property BatchPriceTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property BatchPriceTextBox() As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property BatchQtyTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property BatchQtyTextBox() As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property ItemQtyTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ItemQtyTextBox() As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property LinePriceTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property LinePriceTextBox() As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property ProductTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ProductTypeIDComboBox() As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property PurchaseOrderLineNoTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property PurchaseOrderLineNoTextTextBox() As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property SupplierProductIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property SupplierProductIDComboBox() As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProductOptionIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ProductOptionIDComboBox() As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
End Class
End Namespace
