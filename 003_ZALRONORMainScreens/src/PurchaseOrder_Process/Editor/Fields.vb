' Builds the editor's controls and holds its screen state. The constructor creates the header
' labels, the Save and Close buttons, and one input control with its caption label for each
' editable item. It puts every input, every caption label and the Save button in the "Purchasing"
' security group and gives each input a design-time permission type. The plain nullable properties
' are not controls; DataBinder fills them from the cached order record, and SubtitleText supplies
' the screen subtitle.
Imports System.Drawing
Imports System.ComponentModel
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DatePickers
Imports RalnoRo.WinForms.Controls.GridViews
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.MaskedTextBox
Imports RalnoRo.WinForms.Controls.Spinners
Imports RalnoRo.WinForms.Security

Namespace PurchaseOrder_Process.Editor
Public Class Fields
  Implements IFields

#Region "Screen Field Declarations"
  Private ReadOnly _cfg As Configuration

  Public Sub New(configuration As Configuration)
    _cfg = configuration

    HeaderPanelTitleLabel = New Label() With
                            {
                              .Font = StyleHelper.GetFont(14, False, False),
                              .ForeColor = Color.White,
                              .Caption = "Purchase Order Processing"
                            }

    HeaderPanelSubTitleLabel = New Label() With
                                {
                                  .Font = StyleHelper.GetFont(12, False, False),
                                  .ForeColor = Color.Yellow
                                }

    ' Only Save is marked IsDataAction and placed in the Purchasing security group; Close has
    ' neither, and both have DefaultTabStop turned off.
    MainCancelButton = New Button() With {.Caption = "&Close", .Height = 29, .DefaultTabStop = FALSE}
    MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = FALSE}
    MainSaveButton.ControlPermissions.SecurityGroup = "Purchasing"
    SupplierContactEmailTextBox = New NonMaskedTextBox() With
    {
       .Name = "SupplierContactEmailTextBox",
       .Height = 23
    }


    SupplierContactEmailTextBox.ControlPermissions.SecurityGroup = "Purchasing"
    ' The email box is DisabledVisible by design, so it shows the stored supplier address but is
    ' not enabled for input, while the two checkboxes and the combo start as VisibleEnabled.
    SupplierContactEmailTextBox.ControlPermissions.DesignPermissionType = PermissionType.DisabledVisible
    SupplierContactEmailTextBox_Label = New Label() With {.Caption = "Supplier Contact Email:"}
    SupplierContactEmailTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"
    Confirm_Purchase_OrderCheckBox = New CheckBox() With
    {
       .Name = "Confirm_Purchase_OrderCheckBox",
       .Height = 23
    }

    Confirm_Purchase_OrderCheckBox.ControlPermissions.SecurityGroup = "Purchasing"
    Confirm_Purchase_OrderCheckBox.ControlPermissions.DesignPermissionType = PermissionType.VisibleEnabled
    Confirm_Purchase_OrderCheckBox_Label = New Label() With {.Caption = "Confirm Purchase Order:"}
    Confirm_Purchase_OrderCheckBox_Label.ControlPermissions.SecurityGroup = "Purchasing"
    Send_Purchase_OrderCheckBox = New CheckBox() With
    {
       .Name = "Send_Purchase_OrderCheckBox",
       .Height = 23
    }

    Send_Purchase_OrderCheckBox.ControlPermissions.SecurityGroup = "Purchasing"
    Send_Purchase_OrderCheckBox.ControlPermissions.DesignPermissionType = PermissionType.VisibleEnabled
    Send_Purchase_OrderCheckBox_Label = New Label() With {.Caption = "Send Purchase Order (Print or Email):"}
    Send_Purchase_OrderCheckBox_Label.ControlPermissions.SecurityGroup = "Purchasing"
    CommTypeIDComboBox = New ComboBox() With
    {
       .Name = "CommTypeIDComboBox",
       .Height = 23
    }

    CommTypeIDComboBox.ControlPermissions.SecurityGroup = "Purchasing"
    ' DataBinder also sets this combo's DependencyPermissionType at runtime, to VisibleEnabled
    ' when an order ID is present and DisabledVisible otherwise.
    CommTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.VisibleEnabled
    CommTypeIDComboBox_Label = New Label() With {.Caption = "Print or Email:"}
    CommTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Purchasing"
  End Sub

  Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
  Public Property AppScreenID As Integer? = 2337 Implements IFields.AppScreenID
  Public Property MainSaveButton As Button Implements IFields.MainSaveButton
  Public Property MainCancelButton As Button Implements IFields.MainCancelButton

  ''' <summary>
  ''' DataBinder writes these from the cached row; IsCancelled, IsConfirmed and IsDraft are reset to
  ''' False on the first refresh when no order ID is given.
  ''' </summary>
  Public Property IsCancelled As Boolean?  'System.Boolean
  Public Property IsConfirmed As Boolean? 'System.Boolean
  Public Property IsDraft As Boolean? 'System.Boolean
  Public Property OrderStatusID As Integer?  'System.Int32
  ''' <summary>
  ''' PurchaseOrderID decides whether DataBinder loads a record at all; when it is Nothing no order
  ''' is fetched and the combo is disabled.
  ''' </summary>
  Public Property PurchaseOrderID As Integer?  'System.Int32
  Public Property SentDateTime As DateTime?  'System.DateTime
  ''' <summary>
  ''' Returned by DataBinder.GetScreenSubTitle as the screen's subtitle.
  ''' </summary>
  Public Property SubtitleText As String  'System.String
  Public Property SupplierContactEmailTextBox_Label As Label
  Public Property SupplierContactEmailTextBox As NonMaskedTextBox 'System.String
  Public Property Confirm_Purchase_OrderCheckBox_Label As Label
  ''' <summary>
  ''' Both checkboxes are cleared on the first refresh and never loaded from the record; Controller
  ''' routes their toggle changes to BusinessLogic.
  ''' </summary>
  Public Property Confirm_Purchase_OrderCheckBox As CheckBox 'System.Boolean
  Public Property Send_Purchase_OrderCheckBox_Label As Label
  Public Property Send_Purchase_OrderCheckBox As CheckBox 'System.Boolean
  Public Property CommTypeIDComboBox_Label As Label
  Public Property CommTypeIDComboBox As ComboBox 
#End Region

End Class
End Namespace
