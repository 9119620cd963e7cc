Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace Product.Details
   ''' <summary>
   ''' The constructor creates every control, tab, button and grid column for the product details
   ''' screen. The other members only hold those objects or plain state values.
   ''' </summary>
   Public Class Fields
      Implements IFields

      ''' <summary>
      ''' The configuration is kept only to be passed to Tabs.UseCustomKeyHandlers at the end of the
      ''' constructor.
      ''' </summary>
      Private ReadOnly _cfg As Configuration

      ''' <summary>
      ''' The constructor builds these as a 14-point white title, a 12-point yellow subtitle and an
      ''' 8.25-point top-right-aligned white user line.
      ''' </summary>
      Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
      Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
      Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

      ''' <summary>
      ''' The property initialiser runs before the constructor body, so the value is in place from
      ''' construction. The setter lets callers replace it or clear it to Nothing.
      ''' </summary>
      Public Property AppScreenID As Integer? = 2266 Implements IFields.AppScreenID

      ''' <summary>
      ''' The strip is assigned last in the constructor, after both of its tabs have been created.
      ''' </summary>
      Public Property Tabs As TabStrip Implements IFields.Tabs
      Public Property MainTab As Tab Implements IFields.MainTab
      Public Property ProductOptionTab As Tab Implements IFields.ProductOptionTab

      ''' <summary>
      ''' Both save buttons are data actions in the "Products" security group, while the cancel
      ''' buttons have neither. All four of these buttons are created with DefaultTabStop False.
      ''' </summary>
      Public Property MainSaveButton As Button Implements IFields.MainSaveButton
      Public Property MainCancelButton As Button Implements IFields.MainCancelButton

      Public Property ProductOptionSaveButton As Button Implements IFields.ProductOptionSaveButton
      Public Property ProductOptionCancelButton As Button Implements IFields.ProductOptionCancelButton

      ' ReSharper disable once MemberCanBePrivate.Global
      Public Property AddProductButton As Button Implements IFields.AddProductButton
      ''' <summary>
      ''' Like AddProductButton, this is a data action in the "Products" group. Its caption, "Delete
      ''' Product", is the one button caption here without an "&amp;".
      ''' </summary>
      Public Property DeleteButton As Button Implements IFields.DeleteButton
      ''' <summary>
      ''' This is the one button in the "Product Prices" security group and the only button
      ''' explicitly created with IsDataAction False.
      ''' </summary>
      Public Property ViewSupplierProductButton As Button Implements IFields.ViewSupplierProductButton

      ''' <summary>
      ''' These values start as Nothing and are not set anywhere in this class. ProductFullName has
      ''' no Implements clause, so it is reachable only through the Fields type, not through
      ''' IFields.
      ''' </summary>
      Public Property ClientID As Integer? = Nothing Implements IFields.ClientID
      Public Property EndClientID As Integer? = Nothing Implements IFields.EndClientID
      Public Property HasProductOption As Boolean? = Nothing Implements IFields.HasProductOption
      Public Property ProductFullName As String = Nothing
      Public Property ProductID As Integer? = Nothing Implements IFields.ProductID

      ''' <summary>
      ''' Each input control pairs with a _Label member. The constructor gives both the "Products"
      ''' group, but only the input gets a DesignPermissionType.
      ''' </summary>
      Public Property DefaultStockLocationIDComboBox_Label As Label Implements IFields.DefaultStockLocationIDComboBox_Label
      Public Property DefaultStockLocationIDComboBox As ComboBox Implements IFields.DefaultStockLocationIDComboBox
      Public Property IsActiveCheckBox_Label As Label Implements IFields.IsActiveCheckBox_Label
      Public Property IsActiveCheckBox As CheckBox Implements IFields.IsActiveCheckBox
      Public Property IsConsumableCheckBox_Label As Label Implements IFields.IsConsumableCheckBox_Label
      Public Property IsConsumableCheckBox As CheckBox Implements IFields.IsConsumableCheckBox
      Public Property NotesTextBox_Label As Label Implements IFields.NotesTextBox_Label
      Public Property NotesTextBox As NonMaskedTextBox Implements IFields.NotesTextBox
      Public Property ProductCodeTextBox_Label As Label Implements IFields.ProductCodeTextBox_Label
      Public Property ProductCodeTextBox As NonMaskedTextBox Implements IFields.ProductCodeTextBox
      Public Property ProductNameTextBox_Label As Label Implements IFields.ProductNameTextBox_Label
      Public Property ProductNameTextBox As NonMaskedTextBox Implements IFields.ProductNameTextBox
      Public Property ProductNoTextBox_Label As Label Implements IFields.ProductNoTextBox_Label
      Public Property ProductNoTextBox As MaskedNumericTextBox(Of Integer) Implements IFields.ProductNoTextBox
      Public Property ProductTypeIDComboBox_Label As Label Implements IFields.ProductTypeIDComboBox_Label
      Public Property ProductTypeIDComboBox As ComboBox Implements IFields.ProductTypeIDComboBox
      Public Property TargetQtyTextBox_Label As Label Implements IFields.TargetQtyTextBox_Label
      Public Property TargetQtyTextBox As MaskedNumericTextBox(Of Decimal) Implements IFields.TargetQtyTextBox

      ''' <summary>
      ''' Shared properties belong to the type rather than to one Fields instance, so each
      ''' constructor call overwrites the columns that every instance sees.
      ''' </summary>
      Friend Structure ProductOptionGrid_Columns
         ''' <summary>
         ''' These are hidden bookkeeping columns, all plain text, with no caption and no width.
         ''' </summary>
         Public Shared Property COLUMN_ISVALID As GridColumn
         Public Shared Property COLUMN_HASCHANGED As GridColumn
         Public Shared Property COLUMN_ISDELETED As GridColumn

         Public Shared Property COLUMN_ERRORFLAG As GridColumn
         Public Shared Property COLUMN_ERRORBUTTON As GridColumn
         Public Shared Property COLUMN_ERRORTEXT As GridColumn

         ''' <summary>
         ''' The data columns are named by ProductOption.Fields constants. DeleteButton is the
         ''' exception and uses its own name, "PRODUCTOPTIONGRID_DELETEBUTTON".
         ''' </summary>
         Public Shared Property ProductID As GridColumn
         Public Shared Property ProductOptionID As GridColumn
         Public Shared Property ProductOptionName As GridColumn
         Public Shared Property IsActive As GridColumn
         Public Shared Property DeleteButton As GridColumn

      End Structure
      ''' <summary>
      ''' The grid is created only after the nested structure's columns have been filled, and it is
      ''' keyed on the PRODUCTOPTIONID field.
      ''' </summary>
      Public Property ProductOptionGrid As Grid Implements IFields.ProductOptionGrid

      ''' <summary>
      ''' The steps run in dependency order. The structure's columns are set before the grid that is
      ''' handed the structure's type, and both tabs exist before the strip is built from them.
      ''' </summary>
      Public Sub New(ByVal configuration As Configuration)
         _cfg = configuration

         ' Only the title gets a fixed caption here; the subtitle label is created empty.
         HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Product Details"}
         HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
         ' This line reads WFSV.CurrentUser twice, so a current user must be set before
         ' construction or the member access fails. For example, display name "Store Desk" with
         ' role "Manager" gives "Store Desk - Manager".
         HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

         ' The name "Main" is the same string passed as the starting tab when Tabs is built at the
         ' end of the constructor, so renaming one without the other breaks that link.
         MainTab = New Tab() With {.Name = "Main", .Caption = "Main Details"}
         MainTab.ControlPermissions.SecurityGroup = "Products"

         ' Neither cancel button gets a security group, unlike every save button here.
         MainCancelButton = New Button() With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}

         MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
         MainSaveButton.ControlPermissions.SecurityGroup = "Products"

         ' This tab is named "ProductOption" and, like MainTab, belongs to the "Products" group.
         ProductOptionTab = New Tab() With {.Name = "ProductOption", .Caption = "Product Options"}
         ProductOptionTab.ControlPermissions.SecurityGroup = "Products"

         ProductOptionCancelButton = New Button() With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}

         ProductOptionSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
         ProductOptionSaveButton.ControlPermissions.SecurityGroup = "Products"

         ' This button is created without setting DefaultTabStop, unlike the save and cancel
         ' buttons.
         AddProductButton = New Button() With {.Caption = "&Add Product", .Name = "AddProduct", .Height = 29, .IsDataAction = True}
         AddProductButton.ControlPermissions.SecurityGroup = "Products"

         DeleteButton = New Button() With {.Caption = "Delete Product", .Name = "Delete", .Height = 29, .IsDataAction = True}
         DeleteButton.ControlPermissions.SecurityGroup = "Products"

         ViewSupplierProductButton = New Button() With {.Caption = "&View Suppliers && Prices >>", .Name = "ViewSupplierProduct", .Height = 29, .IsDataAction = False}
         ViewSupplierProductButton.ControlPermissions.SecurityGroup = "Product Prices"

         ' Both combo boxes are created with no items, and nothing in this class fills them.
         DefaultStockLocationIDComboBox = New ComboBox() With {.Name = "DefaultStockLocationIDComboBox", .Height = 23}
         DefaultStockLocationIDComboBox.ControlPermissions.SecurityGroup = "Products"
         ' This input is set to Edit. Only ProductCodeTextBox and ProductNoTextBox are set to
         ' Display.
         DefaultStockLocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
         DefaultStockLocationIDComboBox_Label = New Label() With {.Caption = "Default Product Location:"}
         DefaultStockLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Products"
         IsActiveCheckBox = New CheckBox() With {.Name = "IsActiveCheckBox", .Height = 23}
         IsActiveCheckBox.ControlPermissions.SecurityGroup = "Products"
         IsActiveCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
         IsActiveCheckBox_Label = New Label() With {.Caption = "Active?:"}
         IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Products"
         IsConsumableCheckBox = New CheckBox() With {.Name = "IsConsumableCheckBox", .Height = 23}
         IsConsumableCheckBox.ControlPermissions.SecurityGroup = "Products"
         IsConsumableCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
         IsConsumableCheckBox_Label = New Label() With {.Caption = "Consumable?:"}
         IsConsumableCheckBox_Label.ControlPermissions.SecurityGroup = "Products"
         ' The notes box is multi-line yet has the same 23 height as the single-line inputs. Its
         ' caption reads "Description:" even though the member is named NotesTextBox.
         NotesTextBox = New NonMaskedTextBox() With {.Name = "NotesTextBox", .IsMultiLine = True, .Height = 23}
         NotesTextBox.ControlPermissions.SecurityGroup = "Products"
         NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
         NotesTextBox_Label = New Label() With {.Caption = "Description:"}
         NotesTextBox_Label.ControlPermissions.SecurityGroup = "Products"
         ProductCodeTextBox = New NonMaskedTextBox() With {.Name = "ProductCodeTextBox", .Height = 23}
         ProductCodeTextBox.ControlPermissions.SecurityGroup = "Products"
         ' This input is set to Display, as is ProductNoTextBox; every other input here is set to
         ' Edit.
         ProductCodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Display
         ProductCodeTextBox_Label = New Label() With {.Caption = "Preferred Supplier Code:"}
         ProductCodeTextBox_Label.ControlPermissions.SecurityGroup = "Products"
         ' This is one of two required inputs, the other being ProductTypeIDComboBox, and both
         ' captions end in "*". Its length is capped at 50 characters.
         ProductNameTextBox = New NonMaskedTextBox() With {.Name = "ProductNameTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
         ProductNameTextBox.ControlPermissions.SecurityGroup = "Products"
         ProductNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
         ProductNameTextBox_Label = New Label() With {.Caption = "Product Name: *"}
         ProductNameTextBox_Label.ControlPermissions.SecurityGroup = "Products"
         ' "d0" is the .NET decimal integer format with no minimum digit count, so 42 shows as
         ' "42" and -7 as "-7".
         ProductNoTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "ProductNoTextBox", .FormatString = "d0", .Height = 23}
         ProductNoTextBox.ControlPermissions.SecurityGroup = "Products"
         ProductNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Display
         ProductNoTextBox_Label = New Label() With {.Caption = "Product No:"}
         ProductNoTextBox_Label.ControlPermissions.SecurityGroup = "Products"
         ProductTypeIDComboBox = New ComboBox() With {.Name = "ProductTypeIDComboBox", .IsRequired = True, .Height = 23}
         ProductTypeIDComboBox.ControlPermissions.SecurityGroup = "Products"
         ProductTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
         ProductTypeIDComboBox_Label = New Label() With {.Caption = "Product Type: *"}
         ProductTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Products"
         ' The value is bounded from 0D to 100000000000D, which is one hundred billion. Under the
         ' "g" general format, a Decimal such as 12.50 keeps its scale and shows as "12.50".
         TargetQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "TargetQtyTextBox", .MinValue = 0D, .MaxValue = 100000000000D, .FormatString = "g", .Height = 23}
         TargetQtyTextBox.ControlPermissions.SecurityGroup = "Products"
         TargetQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
         TargetQtyTextBox_Label = New Label() With {.Caption = "Target Stock Qty:"}
         TargetQtyTextBox_Label.ControlPermissions.SecurityGroup = "Products"

         ' The six bookkeeping and error columns share these arguments apart from name, width and
         ' pin, and all of them are hidden text columns.
         ProductOptionGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ProductOptionGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ProductOptionGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ProductOptionGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' This is the only bookkeeping or error column given a width (21) and a left pin, yet it
         ' is still created with PermissionType.Hidden.
         ProductOptionGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ProductOptionGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' Naming the columns by ProductOption.Fields constants lines them up with that silo's
         ' field names. Both id columns are hidden integer columns.
         ProductOptionGrid_Columns.ProductID = New GridColumn(ZALRONOR.Common.DAL.Silos.ProductOption.Fields.PRODUCTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ProductOptionGrid_Columns.ProductOptionID = New GridColumn(ZALRONOR.Common.DAL.Silos.ProductOption.Fields.PRODUCTOPTIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' This is the only text column that is shown: it is captioned "Product Option", has Edit
         ' permission and belongs to the "Products" group.
         ProductOptionGrid_Columns.ProductOptionName = New GridColumn(ZALRONOR.Common.DAL.Silos.ProductOption.Fields.PRODUCTOPTIONNAME, ColumnType.Text, "Product Option", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, 100, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' This is a 60-wide, centred check box column captioned "Active?".
         ProductOptionGrid_Columns.IsActive = New GridColumn(ZALRONOR.Common.DAL.Silos.ProductOption.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, True, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' The column is 21 wide and pinned right, mirroring the error button pinned on the left.
         ' Its fixed name keeps it apart from the data field names.
         ProductOptionGrid_Columns.DeleteButton = New GridColumn("PRODUCTOPTIONGRID_DELETEBUTTON", ColumnType.Button, "X", 21, PinnedColumnPosition.Right, PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         ' The grid receives the column structure's Type rather than the column objects,
         ' PRODUCTOPTIONID as its key field, and the "Products" group.
         ProductOptionGrid = New Grid("ProductOptionGrid", GetType(ProductOptionGrid_Columns), ZALRONOR.Common.DAL.Silos.ProductOption.Fields.PRODUCTOPTIONID, PermissionType.Edit, False, False, False, False, True, False, "Products", True, Nothing, Nothing, Nothing, False, False)

         ' The list puts MainTab first and ProductOptionTab second, and the "Main" argument
         ' matches MainTab.Name.
         Tabs = New TabStrip(New List(Of Tab)({MainTab, ProductOptionTab}), "Main")
         ' This is the only use of _cfg: the strip is given the configuration for its custom key
         ' handling.
         Tabs.UseCustomKeyHandlers(_cfg)
      End Sub
   End Class
End Namespace
