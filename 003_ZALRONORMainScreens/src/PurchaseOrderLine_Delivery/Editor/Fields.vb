' Builds and holds the controls for a screen that confirms the delivery of a purchase order item.
' The constructor keeps the configuration and creates the header labels, the Save and Close
' buttons, and twelve input or display controls, each paired with a caption label. Every input
' control and every caption label is placed in the "Stock" security group. The controls the user
' fills in are marked Optional. The controls that only show order and product details are marked
' Inquiry. The nullable ID and date properties start as Nothing and are filled by callers, not by
' this class.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace PurchaseOrderLine_Delivery.Editor
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Configuration passed to the constructor, stored once and read-only for the life of the
        ''' instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The Screen Title label, which should show at the top of the screen
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Labels.Label

        ''' <summary>
        ''' Created in the constructor with a size 12 yellow font and no caption, so its text must
        ''' be set after construction.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Labels.Label

        ''' <summary>
        ''' The Screen info label, which should show at the top of the screen
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Labels.Label

        ''' <summary>
        ''' Unlike the ID properties below, this one starts with a value instead of Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 2345
        Public Property MainSaveButton As Buttons.Button
        Public Property MainCancelButton As Buttons.Button

        ''' <summary>
        ''' Keys of the delivery and order line being edited; each stays Nothing until a caller sets
        ''' it, so code reading them should check HasValue first.
        ''' </summary>
        Public Property DeliveryLocationID As Integer? = Nothing

        Public Property ProductID As Integer? = Nothing

        Public Property PurchaseOrderID As Integer? = Nothing

        Public Property PurchaseOrderLineID As Integer? = Nothing

        Public Property PurchaseOrderNo As Integer? = Nothing

        Public Property SupplierID As Integer? = Nothing

        ''' <summary>
        ''' Used to filter delivery record by delivery date
        ''' </summary>
        Public Property DeliveryFromDate As Date? = Nothing

        ''' <summary>
        ''' Used to filter delivery record by delivery date
        ''' </summary>
        Public Property DeliveryToDate As Date? = Nothing

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' The title uses size 14 and the subtitle size 12, both through the shared style
            ' helper, so header styling stays consistent with other screens.
            HeaderPanelTitleLabel = New Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Confirm Order Item delivery"}

            HeaderPanelSubTitleLabel = New Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            MainCancelButton = New Buttons.Button() With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' Only Save is flagged as a data action and placed in the Stock security group; Close
            ' gets neither, and both are left out of the default tab order.
            MainSaveButton = New Buttons.Button() With {
                    .IsDataAction = True,
                    .Caption = "&Save",
                    .Height = 29,
                    .DefaultTabStop = False
                }
            MainSaveButton.ControlPermissions.SecurityGroup = "Stock"

            ' The only quantity with an upper bound: values must lie between 0 and 100000000000.
            ' The "n0" format shows no decimal places, so 1234 appears as "1,234" in an English
            ' culture.
            DeliveryQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "DeliveryQtyTextBox",
                .IsRequired = True,
                .MinValue = 0,
                .MaxValue = 100000000000D,
                .FormatString = "n0",
                .Height = 23
            }
            ' Optional is the permission type given to every field the user edits on this screen.
            ' Inquiry is used for the display-only fields.
            DeliveryQtyTextBox.ControlPermissions.SecurityGroup = "Stock"
            DeliveryQtyTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
            ' The trailing asterisk in the caption marks a required field and matches IsRequired
            ' above; if one of them changes, the other should change too.
            DeliveryQtyTextBox_Label = New Labels.Label With {
                .Caption = "Delivery Qty: *"
            }
            DeliveryQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

            ' No items or data source are set here, so the list of stock locations has to be
            ' loaded after construction.
            DeliveryStockLocationIDComboBox = New ComboBoxes.ComboBox With {
                .Name = "DeliveryStockLocationIDComboBox",
                .Height = 23
            }
            DeliveryStockLocationIDComboBox.ControlPermissions.SecurityGroup = "Stock"
            DeliveryStockLocationIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
            DeliveryStockLocationIDComboBox_Label = New Labels.Label With {
                .Caption = "Stock Location:"
            }
            DeliveryStockLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock"

            ' Neither required nor range-limited, and marked Inquiry, because it shows the ordered
            ' quantity rather than taking input.
            ItemQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "ItemQtyTextBox",
                .FormatString = "n0",
                .Height = 23
            }
            ItemQtyTextBox.ControlPermissions.SecurityGroup = "Stock"
            ItemQtyTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Inquiry
            ItemQtyTextBox_Label = New Labels.Label With {
                .Caption = "Order Item Qty:"
            }
            ItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

            ' Limited to 500 characters. It is multi-line but only 23 high, the same height as the
            ' single-line boxes.
            NotesTextBox = New TextBoxes.NonMaskedTextBox With {
                .Name = "NotesTextBox",
                .MaxLength = 500,
                .IsMultiLine = True,
                .Height = 23
            }
            NotesTextBox.ControlPermissions.SecurityGroup = "Stock"
            NotesTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
            NotesTextBox_Label = New Labels.Label With {
                .Caption = "Notes:"
            }
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

            ' Set up the same way as the item quantity: display-only, with no range and no
            ' required flag.
            OutstandingQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "OutstandingQtyTextBox",
                .FormatString = "n0",
                .Height = 23
            }
            OutstandingQtyTextBox.ControlPermissions.SecurityGroup = "Stock"
            OutstandingQtyTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Inquiry
            OutstandingQtyTextBox_Label = New Labels.Label With {
                .Caption = "Outstanding Item Qty:"
            }
            OutstandingQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

            ' This and the next three text boxes show product, option, order number and supplier
            ' text. All four are marked Inquiry and have no length or required rules.
            ProductNameTextBox = New TextBoxes.NonMaskedTextBox With {
                .Name = "ProductNameTextBox",
                .Height = 23
            }
            ProductNameTextBox.ControlPermissions.SecurityGroup = "Stock"
            ProductNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Inquiry
            ProductNameTextBox_Label = New Labels.Label With {
                .Caption = "Product:"
            }
            ProductNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

            ProductOptionNameTextBox = New TextBoxes.NonMaskedTextBox With {
                .Name = "ProductOptionNameTextBox",
                .Height = 23
            }
            ProductOptionNameTextBox.ControlPermissions.SecurityGroup = "Stock"
            ProductOptionNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Inquiry
            ProductOptionNameTextBox_Label = New Labels.Label With {
                .Caption = "Product Option:"
            }
            ProductOptionNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

            PurchaseOrderLineNoTextTextBox = New TextBoxes.NonMaskedTextBox With {
                .Name = "PurchaseOrderLineNoTextTextBox",
                .Height = 23
            }
            PurchaseOrderLineNoTextTextBox.ControlPermissions.SecurityGroup = "Stock"
            PurchaseOrderLineNoTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Inquiry
            PurchaseOrderLineNoTextTextBox_Label = New Labels.Label With {
                .Caption = "PO No:"
            }
            PurchaseOrderLineNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

            SupplierNameTextBox = New TextBoxes.NonMaskedTextBox With {
                .Name = "SupplierNameTextBox",
                .Height = 23
            }
            SupplierNameTextBox.ControlPermissions.SecurityGroup = "Stock"
            SupplierNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Inquiry
            SupplierNameTextBox_Label = New Labels.Label With {
                .Caption = "Supplier:"
            }
            SupplierNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

            ' This box and the non-delivered and rejected boxes are required and cannot be
            ' negative. Unlike the delivery quantity, they have no upper bound.
            FaultyQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "FaultyQtyTextBox",
                .IsRequired = True,
                .MinValue = 0,
                .FormatString = "n0",
                .Height = 23
            }
            FaultyQtyTextBox.ControlPermissions.SecurityGroup = "Stock"
            FaultyQtyTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
            FaultyQtyTextBox_Label = New Labels.Label With {
                .Caption = "Faulty Item Qty: *"
            }
            FaultyQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

            ' Same rules as the faulty quantity: required, minimum 0, whole-number display,
            ' editable as Optional.
            NonDeliveryQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "NonDeliveryQtyTextBox",
                .IsRequired = True,
                .MinValue = 0,
                .FormatString = "n0",
                .Height = 23
            }
            NonDeliveryQtyTextBox.ControlPermissions.SecurityGroup = "Stock"
            NonDeliveryQtyTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
            NonDeliveryQtyTextBox_Label = New Labels.Label With {
                .Caption = "Non-delivered Item Qty: *"
            }
            NonDeliveryQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

            ' The last of the three required exception quantities. Its caption label is given the
            ' Stock group like every other label here.
            RejectQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "RejectQtyTextBox",
                .IsRequired = True,
                .MinValue = 0,
                .FormatString = "n0",
                .Height = 23
            }
            RejectQtyTextBox.ControlPermissions.SecurityGroup = "Stock"
            RejectQtyTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
            RejectQtyTextBox_Label = New Labels.Label With {
                .Caption = "Rejected Item Qty: *"
            }
            RejectQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

        End Sub

        ''' <summary>
        ''' Control properties from here down are all assigned in the constructor. They are publicly
        ''' settable, so a caller can replace a control after construction, and the replacement will
        ''' lack the settings applied above.
        ''' </summary>
        Public Property DeliveryQtyTextBox_Label As Labels.Label

        Public Property DeliveryQtyTextBox As _
            MaskedNumericTextBox(Of Decimal)

        Public Property DeliveryStockLocationIDComboBox_Label As Labels.Label

        Public Property DeliveryStockLocationIDComboBox As ComboBoxes.ComboBox

        Public Property ItemQtyTextBox_Label As Labels.Label

        Public Property ItemQtyTextBox As _
            MaskedNumericTextBox(Of Decimal)

        Public Property NotesTextBox_Label As Labels.Label

        Public Property NotesTextBox As _
            TextBoxes.NonMaskedTextBox

        Public Property OutstandingQtyTextBox_Label As Labels.Label

        Public Property OutstandingQtyTextBox As _
            MaskedNumericTextBox(Of Decimal)

        Public Property ProductNameTextBox_Label As Labels.Label

        Public Property ProductNameTextBox As _
            TextBoxes.NonMaskedTextBox

        Public Property ProductOptionNameTextBox_Label As Labels.Label

        Public Property ProductOptionNameTextBox As _
            TextBoxes.NonMaskedTextBox

        Public Property PurchaseOrderLineNoTextTextBox_Label As Labels.Label

        Public Property PurchaseOrderLineNoTextTextBox As _
            TextBoxes.NonMaskedTextBox

        Public Property SupplierNameTextBox_Label As Labels.Label

        Public Property SupplierNameTextBox As _
            TextBoxes.NonMaskedTextBox

        Public Property FaultyQtyTextBox_Label As Labels.Label

        ''' <summary>
        ''' Read and written through this property, so any layout or validation code refers to the
        ''' same instance the constructor set up.
        ''' </summary>
        Public Property FaultyQtyTextBox As _
            MaskedNumericTextBox(Of Decimal)

        Public Property NonDeliveryQtyTextBox_Label As Labels.Label

        Public Property NonDeliveryQtyTextBox As _
            MaskedNumericTextBox(Of Decimal)

        Public Property RejectQtyTextBox_Label As Labels.Label

        ''' <summary>
        ''' Last of the twelve control and label pairs; a new field needs both properties here plus
        ''' matching setup in the constructor.
        ''' </summary>
        Public Property RejectQtyTextBox As _
            MaskedNumericTextBox(Of Decimal)
    End Class

End Namespace
