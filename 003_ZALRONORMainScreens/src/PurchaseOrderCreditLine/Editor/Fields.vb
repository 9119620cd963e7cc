' Builds the set of controls for an editor screen that records a credit against a purchase order,
' and holds the record's key values next to them. The constructor creates every label, button,
' text box and combo box, then sets its caption, format, limits and size. It places each control
' it builds in the "Purchasing" security group, and marks input controls as Writable or ReadOnly.
' Other code reads the properties to lay out and bind the screen. The nullable value properties
' start empty and are not tied to any control here.
Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels

Namespace PurchaseOrderCreditLine.Editor

    ''' <summary>
    ''' Only the header labels and the three main buttons satisfy IFields; the editor-specific
    ''' controls and values are plain public properties that callers must reach through this
    ''' concrete type.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Set once by the constructor and never replaced, since the field is ReadOnly.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Creates each control and then sets its permissions, because ControlPermissions is
        ''' reached on the object after it exists. Every control that has a caption gets its own
        ''' "Purchasing" group, labels included, so hiding or locking a field by permission can
        ''' apply to its label as well.
        ''' </summary>
        Public Sub New(ByVal configuration As ZALRONOR.Main.Screens.PurchaseOrderCreditLine.Editor.Configuration)

            _cfg = configuration

            ' Only the title gets a fixed caption; the subtitle below is styled but left without
            ' text.
            HeaderPanelTitleLabel = New Controls.Labels.Label() With {
                .Font = WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False),
                .ForeColor = Color.White,
                .Caption = "Credit item"
            }

            ' Gets no caption here; the SubtitleText property holds a string separately and
            ' nothing in this class copies it onto this label.
            HeaderPanelSubTitleLabel = New Controls.Labels.Label() With {
                .Font = WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False),
                .ForeColor = Color.Yellow
            }

            ' Unlike Save and Delete, Close is not flagged as a data action and gets no security
            ' group, so closing does not depend on Purchasing rights.
            MainCancelButton = New Controls.Buttons.Button() With {
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' IsDataAction together with the Purchasing group set just below separates Save from
            ' the plain Close button.
            MainSaveButton = New Controls.Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }

            MainSaveButton.ControlPermissions.SecurityGroup = "Purchasing"

            MainDeleteButton = New Controls.Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Delete",
                .Height = 29,
                .DefaultTabStop = False
            }

            MainDeleteButton.ControlPermissions.SecurityGroup = "Purchasing"

            ' The multi-line box is limited to 500 characters but starts at the same single-row
            ' height of 23 as the other inputs.
            NotesTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
                .Name = "NotesTextBox",
                .MaxLength = 500,
                .IsMultiLine = True,
                .Height = 23
            }

            NotesTextBox.ControlPermissions.SecurityGroup = "Purchasing"
            NotesTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Writable

            NotesTextBox_Label = New Controls.Labels.Label() With {
                .Caption = "Notes:"
            }
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"


            ' Required, and its label caption ends in "*"; that asterisk appears on exactly the
            ' four controls built with IsRequired = True, so add or drop both together when
            ' changing a field's rule.
            CreditTypeIDComboBox = New WinForms.Controls.ComboBoxes.ComboBox() With {
                .Name = "CreditTypeIDComboBox",
                .IsRequired = True,
                .Height = 23
            }

            CreditTypeIDComboBox.ControlPermissions.SecurityGroup = "Purchasing"
            CreditTypeIDComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Writable

            CreditTypeIDComboBox_Label = New Controls.Labels.Label() With {
                .Caption = "Credit Type: *"
            }
            CreditTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Purchasing"


            ' Typed as Date? so it can hold no value, and marked ReadOnly, so it only shows the
            ' order's date and time, down to the minute.
            OrderDateTimeTextBox = New WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)() With {
                .Name = "OrderDateTimeTextBox",
                .FormatString = "dd MMM yyyy HH:mm",
                .Height = 23
            }

            OrderDateTimeTextBox.ControlPermissions.SecurityGroup = "Purchasing"
            OrderDateTimeTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly

            OrderDateTimeTextBox_Label = New Controls.Labels.Label() With {
                .Caption = "Order Date:"
            }
            OrderDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"


            ' ReadOnly display of the supplier's name; the separate SupplierID property holds the
            ' key.
            SupplierNameTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
                .Name = "SupplierNameTextBox",
                .Height = 23
            }

            SupplierNameTextBox.ControlPermissions.SecurityGroup = "Purchasing"
            SupplierNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly

            SupplierNameTextBox_Label = New Controls.Labels.Label() With {
                .Caption = "Supplier:"
            }
            SupplierNameTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

            ' The only control that gets a security group but no DesignPermissionType; it sits
            ' beside the read-only selector text box below.
            PurchaseOrderLineIDSelector_Button = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Caption = ">>",
                .IsDataAction = True
            }

            PurchaseOrderLineIDSelector_Button.ControlPermissions.SecurityGroup = "Purchasing"

            ' Has no Height set, unlike the other text boxes, and is ReadOnly, so its value comes
            ' from code rather than typing.
            PurchaseOrderLineIDSelector = New WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
                .Name = "PurchaseOrderLineIDSelector"
            }

            PurchaseOrderLineIDSelector.ControlPermissions.SecurityGroup = "Purchasing"
            PurchaseOrderLineIDSelector.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly

            PurchaseOrderLineIDSelector_Label = New Controls.Labels.Label() With {
                .Caption = "Related Order Line No:"
            }
            PurchaseOrderLineIDSelector_Label.ControlPermissions.SecurityGroup = "Purchasing"


            ' Accepts 0 up to 1,000,000,000,000; "c2" shows the value as currency with two
            ' decimals, so 12.5 appears as 12.50 with the culture's currency symbol.
            CreditItemPriceTextBox = New WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)() With {
                .Name = "CreditItemPriceTextBox",
                .IsRequired = True,
                .MinValue = 0,
                .MaxValue = 1000000000000D,
                .FormatString = "c2",
                .Height = 23
            }

            CreditItemPriceTextBox.ControlPermissions.SecurityGroup = "Purchasing"
            CreditItemPriceTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Writable

            CreditItemPriceTextBox_Label = New Controls.Labels.Label() With {
                .Caption = "Item Credit: *"
            }
            CreditItemPriceTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"


            ' Its cap of 100,000,000,000 is one tenth of the price caps, and "n0" shows no decimal
            ' places even though the type is Decimal.
            CreditItemQtyTextBox = New WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)() With {
                .Name = "CreditItemQtyTextBox",
                .IsRequired = True,
                .MinValue = 0,
                .MaxValue = 100000000000D,
                .FormatString = "n0",
                .Height = 23
            }

            CreditItemQtyTextBox.ControlPermissions.SecurityGroup = "Purchasing"
            CreditItemQtyTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Writable

            CreditItemQtyTextBox_Label = New Controls.Labels.Label() With {
                .Caption = "Credit Qty (Items): *"
            }
            CreditItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"


            ' Uses the same range and currency format as the item credit; nothing in this class
            ' works out one value from the other.
            CreditLinePriceTextBox = New WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)() With {
                .Name = "CreditLinePriceTextBox",
                .IsRequired = True,
                .MinValue = 0,
                .MaxValue = 1000000000000D,
                .FormatString = "c2",
                .Height = 23
            }

            CreditLinePriceTextBox.ControlPermissions.SecurityGroup = "Purchasing"
            CreditLinePriceTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Writable

            CreditLinePriceTextBox_Label = New Controls.Labels.Label() With {
                .Caption = "Line Credit: *"
            }
            CreditLinePriceTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

            ' ReadOnly text that describes the related order line.
            OrderLineSummaryTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
                .Name = "OrderLineSummaryTextBox",
                .Height = 23
            }

            OrderLineSummaryTextBox.ControlPermissions.SecurityGroup = "Purchasing"
            OrderLineSummaryTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly

            OrderLineSummaryTextBox_Label = New Controls.Labels.Label() With {
                .Caption = "Line Summary:"
            }
            OrderLineSummaryTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

            ' Writable but not required, so its label has no asterisk.
            ProductOptionIDComboBox = New WinForms.Controls.ComboBoxes.ComboBox() With {
                .Name = "ProductOptionIDComboBox",
                .Height = 23
            }

            ProductOptionIDComboBox.ControlPermissions.SecurityGroup = "Purchasing"
            ProductOptionIDComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Writable

            ProductOptionIDComboBox_Label = New Controls.Labels.Label() With {
                .Caption = "Product Option:"
            }
            ProductOptionIDComboBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

        End Sub

        'Form Control

        Public Property AppScreenID As Integer? = 2339

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel

        ''' <summary>
        ''' The constructor does not create this label, so it stays Nothing until something assigns
        ''' it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

        'Fields
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainSaveButton

        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainCancelButton

        Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainDeleteButton

        ''' <summary>
        ''' These values start as Nothing and are not linked to any control in this class; the
        ''' caller must set and read them.
        ''' </summary>
        Public Property IsCancelled As Boolean? = Nothing
        Public Property IsPending As Boolean? = Nothing
        Public Property PurchaseOrderCreditLineID As Integer? = Nothing
        Public Property PurchaseOrderID As Integer? = Nothing
        Public Property SubtitleText As String = Nothing
        Public Property SupplierID As Integer? = Nothing
        Public Property ProductID As Integer? = Nothing
        Public Property NotesTextBox_Label As Controls.Labels.Label
        Public Property NotesTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property CreditTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property CreditTypeIDComboBox As WinForms.Controls.ComboBoxes.ComboBox
        Public Property OrderDateTimeTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property OrderDateTimeTextBox As WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
        Public Property SupplierNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property SupplierNameTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property PurchaseOrderLineIDSelector_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property PurchaseOrderLineIDSelector As WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property PurchaseOrderLineIDSelector_Button As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Holds the order line key apart from PurchaseOrderLineIDSelector; this class does not
        ''' fill one from the other.
        ''' </summary>
        Public Property PurchaseOrderLineID As Integer? = Nothing
        Public Property CreditItemPriceTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property CreditItemPriceTextBox As WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property CreditItemQtyTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property CreditItemQtyTextBox As WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property CreditLinePriceTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The last of the three required numeric inputs; like the other two, it defaults to the
        ''' Decimal zero rather than to no value.
        ''' </summary>
        Public Property CreditLinePriceTextBox As WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property OrderLineSummaryTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property OrderLineSummaryTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ProductOptionIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ProductOptionIDComboBox As WinForms.Controls.ComboBoxes.ComboBox

    End Class

End Namespace
