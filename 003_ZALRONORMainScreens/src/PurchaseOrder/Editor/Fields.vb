' Holds the editor's controls and the plain column values that DataBinder loads and Main_Save
' sends. The constructor builds the header labels, the Close and Save buttons, and four editor
' controls, each with a matching caption label. Every label and editor control, and the Save
' button, is placed in the "Purchasing" security group. Each editor control also gets a design
' permission type: ReadOnly for the purchaser name, Manipulate for the rest. The column properties
' have no controls of their own. A PurchaseOrderID of Nothing marks an order not yet saved.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Events
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security


Namespace PurchaseOrder.Editor
Public Class Fields
    Implements IFields

#Region "Declarations"

    Private ReadOnly _cfg As Configuration


#Region "Standard Header Panel and Search Panel Controls"

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 2340 Implements IFields.AppScreenID
    Public Property MainSaveButton As Button Implements IFields.MainSaveButton
    Public Property MainCancelButton As Button Implements IFields.MainCancelButton
#End Region


#Region "Screen Specific"

#Region "Column Level Constants"

    ''' <summary>
    ''' These values are set only in code, from the cache, SpawnParameters or defaults.
    ''' PurchaseOrderID is replaced by the ID that a successful save returns.
    ''' </summary>
    Public Property DeliveryExcVAT As Decimal? = Nothing
    Public Property DeliveryLocationID As Integer? = Nothing
    Public Property PrivateNotes As String = Nothing
    Public Property PublicNotes As String = Nothing
    Public Property PurchaseByUID As Integer? = Nothing
    Public Property PurchaseOrderID As Integer? = Nothing

#End Region

#Region "Editor Controls"

    Public Property PurchaseByUserDisplayNameTextBox_Label As Label
    Public Property PurchaseByUserDisplayNameTextBox As NonMaskedTextBox

    Public Property ScheduledDeliveryDateTimeDateTimePicker_Label As Label
    Public Property ScheduledDeliveryDateTimeDateTimePicker As DateTimePicker

    Public Property SupplierIDComboBox_Label As Label
    Public Property SupplierIDComboBox As ComboBox

    Public Property IsAutoPopulateCheckBox_Label As Label
    Public Property IsAutoPopulateCheckBox As CheckBox

#End Region

#End Region

#End Region

#Region "Constructor"

    Public Sub New(configuration As Configuration)

        _cfg = configuration

#Region "Standard Header Panel and Search Panel Controls"

        ' Only the title gets a caption here; the subtitle receives font and colour but no text in
        ' this constructor.
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Add New Purchase Order"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        ' Close has no security group. Save is marked as a data action and limited to Purchasing.
        ' Neither button is a default tab stop.
        MainCancelButton = New Button With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Purchasing"

#End Region

#Region "Screen Specific"

#Region "Editor Controls"

        ' The purchaser name is ReadOnly by design permission. Its text comes from the cache or
        ' from SpawnParameters in DataBinder, not from typing.
        PurchaseByUserDisplayNameTextBox = New NonMaskedTextBox With {.Name = "PurchaseByUserDisplayNameTextBox", .Height = 23}
        With PurchaseByUserDisplayNameTextBox
            .ControlPermissions.SecurityGroup = "Purchasing"
            .ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        End With

        PurchaseByUserDisplayNameTextBox_Label = New Label With {.Caption = "Purchase By:"}
        PurchaseByUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

        ' MinValue and MaxValue set the range Main_PreSave checks against. Both read the same in
        ' day-first or month-first order. The trailing asterisk on the label matches IsRequired.
        ScheduledDeliveryDateTimeDateTimePicker = New DateTimePicker With {.Name = "ScheduledDeliveryDateTimeDateTimePicker", .IsRequired = True, .MinValue = "01/01/2000 00:00", .MaxValue = "01/01/2050 00:00", .FormatString = "dd/MM/yyyy HH:mm", .Height = 23}
        With ScheduledDeliveryDateTimeDateTimePicker
            .ControlPermissions.SecurityGroup = "Purchasing"
            .ControlPermissions.DesignPermissionType = PermissionType.Manipulate
        End With

        ScheduledDeliveryDateTimeDateTimePicker_Label = New Label With {.Caption = "Scheduled Delivery: *"}
        ScheduledDeliveryDateTimeDateTimePicker_Label.ControlPermissions.SecurityGroup = "Purchasing"

        ' Items are not loaded here; DataBinder fills this list and sets the selection on each
        ' refresh.
        SupplierIDComboBox = New ComboBox With {.Name = "SupplierIDComboBox", .IsRequired = True, .Height = 23}
        With SupplierIDComboBox
            .ControlPermissions.SecurityGroup = "Purchasing"
            .ControlPermissions.DesignPermissionType = PermissionType.Manipulate
        End With

        SupplierIDComboBox_Label = New Label With {.Caption = "Supplier: *"}
        SupplierIDComboBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

        ' Not required. For a new order its first value comes from SpawnParameters.IsAutoPopulate.
        IsAutoPopulateCheckBox = New CheckBox With {.Name = "IsAutoPopulateCheckBox", .Height = 23}
        With IsAutoPopulateCheckBox
            .ControlPermissions.SecurityGroup = "Purchasing"
            .ControlPermissions.DesignPermissionType = PermissionType.Manipulate
        End With

        IsAutoPopulateCheckBox_Label = New Label With {.Caption = "Auto-Populate:"}
        IsAutoPopulateCheckBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

#End Region

#End Region

    End Sub

#End Region

End Class
End Namespace
