' Builds every control of the stock move editor in the constructor and exposes them, along with
' the record keys, as properties that DataBinder reads and writes. Each input, its label and the
' save button are put in the "Stock" security group. The four name boxes display the loaded row.
' Only the quantity box and the target location combo are marked required, and their label
' captions carry an asterisk to match.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports System.Drawing
Imports RalnoRo.WinForms.Controls.ComboBoxes

Namespace Stock_Move.Editor

Public Class Fields
  Implements IFields

  Private ReadOnly _cfg As Configuration
  #Region " Constructor"
  Sub New(configuration As Configuration)

    _cfg = configuration

#Region " Controls "
    'Top Left, Top Right Buttons
    HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Move Stock"}
    ' Only the font and colour are set here; no caption is given.
    HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

    MainCancelButton = New Button With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}
    ' Only the save button is flagged as a data action and placed in the security group; Close
    ' gets neither.
    MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
    MainSaveButton.ControlPermissions.SecurityGroup = "Stock"

    'Controls
    LocationNameTextBox = New NonMaskedTextBox With {.Name = "LocationNameTextBox", .Height = 23}
    LocationNameTextBox.ControlPermissions.SecurityGroup = "Stock"
    ' The name boxes get the Enabled design permission type, while the quantity box and the target
    ' combo below get Visible.
    LocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
    LocationNameTextBox_Label = New Label With {.Caption = "Location:"}
    LocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

    ProductNameTextBox = New NonMaskedTextBox With {.Name = "ProductNameTextBox", .Height = 23}
    ProductNameTextBox.ControlPermissions.SecurityGroup = "Stock"
    ProductNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
    ProductNameTextBox_Label = New Label With {.Caption = "Product:"}
    ProductNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

    ProductOptionNameTextBox = New NonMaskedTextBox With {.Name = "ProductOptionNameTextBox", .Height = 23}
    ProductOptionNameTextBox.ControlPermissions.SecurityGroup = "Stock"
    ProductOptionNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
    ProductOptionNameTextBox_Label = New Label With {.Caption = "Product Option:"}
    ProductOptionNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

    StockLocationNameTextBox = New NonMaskedTextBox With {.Name = "StockLocationNameTextBox", .Height = 23}
    StockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock"
    StockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
    StockLocationNameTextBox_Label = New Label With {.Caption = "Stock Location From:"}
    StockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

    ' MinValue 0 and MaxValue 100000000000 are the bounds Main_PreSave checks. Changing them
    ' changes which quantities are refused before saving; for example, 100000000001 would add the
    ' "greater than the maximum value" message.
    StockQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "StockQtyTextBox", .IsRequired = True, .MinValue = 0D, .MaxValue = 100000000000D, .FormatString = "d0", .Height = 23}
    StockQtyTextBox.ControlPermissions.SecurityGroup = "Stock"
    StockQtyTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
    StockQtyTextBox_Label = New Label With {.Caption = "Qty: *"}
    StockQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

    ' Its selected value is passed straight to the stock move as the target location. Its items
    ' come from the StockLocation list loaded in RefreshControls.
    ToStockLocationIDComboBox = New ComboBox With {.Name = "ToStockLocationIDComboBox", .IsRequired = True, .Height = 23}
    ToStockLocationIDComboBox.ControlPermissions.SecurityGroup = "Stock"
    ToStockLocationIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
    ToStockLocationIDComboBox_Label = New Label With {.Caption = "Stock Location To: *"}
    ToStockLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock"

#End Region


  End Sub
#End Region

#Region " Controls Interface "
  Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
  Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
  Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
  ''' <summary>
  ''' A fixed screen number, handed out through IFields.
  ''' </summary>
  Property AppScreenID As Integer? = 2284 Implements IFields.AppScreenID
  Property MainSaveButton As Button Implements IFields.MainSaveButton
  Property MainCancelButton As Button Implements IFields.MainCancelButton
#End Region

#Region " Controls "
  ''' <summary>
  ''' These key values have no control of their own. RefreshControls fills them from the loaded row,
  ''' and Main_Save sends ProductID and ProductOptionID. CurrentStockID decides whether a row is
  ''' loaded at all.
  ''' </summary>
  Property CurrentStockID As Integer? = Nothing
  Property LocationID As Integer? = Nothing
  Property ProductID As Integer? = Nothing
  Property ProductOptionID As Integer? = Nothing
  Property LocationNameTextBox_Label As Label
  Property LocationNameTextBox As NonMaskedTextBox
  Property ProductNameTextBox_Label As Label
  Property ProductNameTextBox As NonMaskedTextBox
  Property ProductOptionNameTextBox_Label As Label
  Property ProductOptionNameTextBox As NonMaskedTextBox
  Property StockLocationNameTextBox_Label As Label
  Property StockLocationNameTextBox As NonMaskedTextBox
  Property StockQtyTextBox_Label As Label
  Property StockQtyTextBox As MaskedNumericTextBox(Of Decimal)
  Property ToStockLocationIDComboBox_Label As Label
  Property ToStockLocationIDComboBox As ComboBox
#End Region

End Class
End Namespace
