' Builds and holds the control models for a product kit details screen: header labels, a two-tab
' strip, a save and cancel pair per tab, kit add, copy and delete actions, a product-type filter,
' the kit header inputs, and an editable grid of kit items. Everything is created once in the
' constructor. The passed Configuration is stored there and used at the end for the tab strip's
' key handling. The grid columns live as Shared properties on a nested structure, so each new
' instance replaces the column objects that every other instance sees. The screen argument
' properties start empty and are left for callers to set.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Bootstrapping
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Menu
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace ProductSelection.Details

    Public Class Fields
        Implements IFields


#Region " Class Level Variables "

        ' Variables
        Private ReadOnly _cfg As Configuration

#End Region


#Region " Screen Control Fields "

        ''' <summary>
        ''' The header labels are exposed through IFields, so code holding only the interface can
        ''' still reach them.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Set by the property initializer, which runs before the constructor body, so the value is
        ''' already in place while the controls below are built; being nullable, a caller can also
        ''' clear it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 2268 Implements IFields.AppScreenID

        Public Property Tabs As TabStrip Implements IFields.Tabs
        Public Property MainTab As Tab Implements IFields.MainTab

        ''' <summary>
        ''' The item tab, its save and cancel buttons, the kit action buttons and the filter
        ''' controls implement no IFields member, so code working only through the interface cannot
        ''' reach them.
        ''' </summary>
        Public Property ProductSelectionItemTab As Tab
        Public Property MainSaveButton As Button Implements IFields.MainSaveButton
        Public Property MainCancelButton As Button Implements IFields.MainCancelButton
        Public Property ProductSelectionItemSaveButton As Button
        Public Property ProductSelectionItemCancelButton As Button
        Public Property AddProductSelectionButton As Button
        Public Property EditProductSelectionCopyButton As Button
        Public Property DeleteButton As Button
        Public Property ProductSelectionItem_ProductTypeIDFilterComboBox As ComboBox
        Public Property ProductSelectionItem_ProductTypeIDFilterComboBox_Label As Label


#End Region

#Region " Screen Arguments "

        ''' <summary>
        ''' Every screen argument defaults to Nothing, which readers must treat as not supplied; the
        ''' nullable value types keep "unset" distinct from zero or False.
        ''' </summary>
        Public Property DefaultStockLocationID As Integer? = Nothing

        Public Property IsConsumable As Boolean? = Nothing

        Public Property ProductFullName As String = Nothing

        Public Property ProductID As Integer? = Nothing

        Public Property ProductTypeID As Integer? = Nothing

        Public Property TargetQty As Decimal? = Nothing

#End Region

#Region " Screen Control Models (fields created at run-time) "

        ''' <summary>
        ''' Only the client combo and its label are bound to IFields; the other header inputs below
        ''' are reachable only through this class.
        ''' </summary>
        Public Property ClientIDComboBox_Label As Label Implements IFields.ClientIDComboBox_Label
        Public Property ClientIDComboBox As ComboBox Implements IFields.ClientIDComboBox
        Public Property EndClientIDComboBox_Label As Label
        Public Property EndClientIDComboBox As ComboBox
        Public Property IsActiveCheckBox_Label As Label
        Public Property IsActiveCheckBox As CheckBox
        Public Property NotesTextBox_Label As Label
        Public Property NotesTextBox As NonMaskedTextBox
        Public Property ProductNameTextBox_Label As Label
        Public Property ProductNameTextBox As NonMaskedTextBox


#End Region

#Region " Screen Grids "
        Public Property ProductSelectionItemGrid As Grid
        ''' <summary>
        ''' Holds no instance data, since every column is a Shared property, and it is the
        ''' structure's type, not an instance, that is passed to the grid constructor.
        ''' </summary>
        Friend Structure ProductSelectionItemGrid_Columns
            ' Error-Checking Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ' Parent Record Column
            Public Shared Property ParentProductID As GridColumn

            ' Primary Key Column
            Public Shared Property ProductSelectionItemID As GridColumn


            ''' <summary>
            ''' Field columns are each built in the constructor against the matching
            ''' ProductSelectionItem field-name constant.
            ''' </summary>
            Public Shared Property ProductTypeID As GridColumn
            Public Shared Property ProductID As GridColumn
            Public Shared Property ProductOptionID As GridColumn
            Public Shared Property IsConsumable As GridColumn
            Public Shared Property ItemQty As GridColumn
            Public Shared Property LastUpdatedText As GridColumn
            ''' <summary>
            ''' Its column name is the grid name plus a suffix rather than a ProductSelectionItem
            ''' field constant.
            ''' </summary>
            Public Shared Property DeleteButton As GridColumn

        End Structure
#End Region

#Region " Constructor "

        ''' <summary>
        ''' Fills every control and column in a fixed order: header labels, tabs and buttons, filter
        ''' and header inputs, grid columns, then the grid, and finally the tab strip, which needs
        ''' both tabs to exist first.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            ' Stored first because the last step, Tabs.UseCustomKeyHandlers, reads it; ReadOnly
            ' means nothing after construction can swap it.
            _cfg = configuration


#Region " Initialize Screen Controls "

            ' Assign Screen Control default properties
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Product Kit Details"
            }
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }
            ' The caption is composed once from the current user at construction, so it keeps
            ' showing whoever was current then. AutoSize off with TopRight alignment keeps the
            ' text pinned to the label's right edge instead of resizing the label.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            ' Tab definitions
            MainTab = New Tab With {
                .Name = "Main",
                .Caption = "Main Details"
            }
            ' Every secured control and grid column here uses the same "Products" group name, so
            ' renaming it means changing each occurrence in this constructor.
            MainTab.ControlPermissions.SecurityGroup = "Products"

            ' Button definitions
            MainCancelButton = New Button With {
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' Only the save buttons and kit action buttons set IsDataAction; both cancel buttons
            ' leave it unset.
            MainSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' The save button gets a security group while the cancel button above gets none.
            MainSaveButton.ControlPermissions.SecurityGroup = "Products"

            ProductSelectionItemTab = New Tab With {
                .Name = "ProductSelectionItem",
                .Caption = "Product Kit Items"
            }
            ProductSelectionItemTab.ControlPermissions.SecurityGroup = "Products"
            ' The item tab repeats the main tab's save and cancel pair with the same captions,
            ' height and permission settings.
            ProductSelectionItemCancelButton = New Button With {
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }
            ProductSelectionItemSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            ProductSelectionItemSaveButton.ControlPermissions.SecurityGroup = "Products"
            ' The ampersand in a caption marks the next letter as the Alt-key mnemonic, so C and S
            ' are taken by Cancel and Save on each tab, and A and P by Add and Copy; a new caption
            ' should avoid reusing them.
            AddProductSelectionButton = New Button With {
                .Caption = "&Add Product Kit",
                .Name = "AddProductSelection",
                .Height = 29,
                .IsDataAction = True
            }
            AddProductSelectionButton.ControlPermissions.SecurityGroup = "Products"
            EditProductSelectionCopyButton = New Button With {
                .Caption = "Co&py Product Kit",
                .Name = "EditProductSelectionCopy",
                .Height = 29,
                .IsDataAction = True
            }
            EditProductSelectionCopyButton.ControlPermissions.SecurityGroup = "Products"
            ' Unlike the other kit actions, Delete has no mnemonic in its caption.
            DeleteButton = New Button With {
                .Caption = "Delete Product Kit",
                .Name = "Delete",
                .Height = 29,
                .IsDataAction = True
            }
            DeleteButton.ControlPermissions.SecurityGroup = "Products"

            ' ComboBox and CheckBox
            ProductSelectionItem_ProductTypeIDFilterComboBox = New ComboBox With {
                .Name = "ProductSelectionItem_ProductTypeIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            ' The filter combo and its label get a design permission type but no security group,
            ' unlike the header inputs that follow.
            ProductSelectionItem_ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.All
            ProductSelectionItem_ProductTypeIDFilterComboBox_Label = New Label With {
                .Caption = "Product Type:"
            }
            ProductSelectionItem_ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.All


            ' Each header input pairs a control given both the "Products" group and
            ' PermissionType.All with a label given only the group.
            ClientIDComboBox = New ComboBox With {
                .Name = "ClientIDComboBox",
                .Height = 23
            }
            ClientIDComboBox.ControlPermissions.SecurityGroup = "Products"
            ClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.All
            ClientIDComboBox_Label = New Label With {
                .Caption = "Client:"
            }
            ClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Products"
            EndClientIDComboBox = New ComboBox With {
                .Name = "EndClientIDComboBox",
                .Height = 23
            }
            EndClientIDComboBox.ControlPermissions.SecurityGroup = "Products"
            EndClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.All
            EndClientIDComboBox_Label = New Label With {
                .Caption = "End User:"
            }
            EndClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Products"
            IsActiveCheckBox = New CheckBox With {
                .Name = "IsActiveCheckBox",
                .Height = 23
            }
            IsActiveCheckBox.ControlPermissions.SecurityGroup = "Products"
            IsActiveCheckBox.ControlPermissions.DesignPermissionType = PermissionType.All
            IsActiveCheckBox_Label = New Label With {
                .Caption = "Active?:"
            }
            IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Products"

            ' Text Box Definitions
            NotesTextBox = New NonMaskedTextBox With {
                .Name = "NotesTextBox",
                .IsMultiLine = True,
                .Height = 23
            }
            ' Multiline, yet given the same 23 height as the single-line controls.
            NotesTextBox.ControlPermissions.SecurityGroup = "Products"
            NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.All
            NotesTextBox_Label = New Label With {
                .Caption = "Notes:"
            }
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Products"
            ' Required and limited to 50 characters; the asterisk in the label caption is the
            ' visible marker of the IsRequired flag.
            ProductNameTextBox = New NonMaskedTextBox With {
                .Name = "ProductNameTextBox",
                .IsRequired = True,
                .MaxLength = 50,
                .Height = 23
            }
            ProductNameTextBox.ControlPermissions.SecurityGroup = "Products"
            ProductNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.All
            ProductNameTextBox_Label = New Label With {
                .Caption = "Product Kit: *"
            }
            ProductNameTextBox_Label.ControlPermissions.SecurityGroup = "Products"

            ' Assign default values for shared Grid Column properties
            ProductSelectionItemGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Unlinked)
            ' The six bookkeeping columns for validity, change, deletion and error state are all
            ' unlinked; only the error button gets a fixed width, 21, and is pinned left,
            ' mirroring the delete button pinned right.
            ProductSelectionItemGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Unlinked)
            ProductSelectionItemGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Unlinked)
            ProductSelectionItemGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Unlinked)
            ProductSelectionItemGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Unlinked, width:=21, pinnedPosition:=PinnedColumnPosition.Left)
            ProductSelectionItemGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Unlinked)

            ' The parent key and item key are numeric columns given no caption or width, unlike
            ' the visible field columns below.
            ProductSelectionItemGrid_Columns.ParentProductID = New GridColumn(ProductSelectionItem.Fields.PARENTPRODUCTID, ColumnType.Numeric)

            ProductSelectionItemGrid_Columns.ProductSelectionItemID = New GridColumn(ProductSelectionItem.Fields.PRODUCTSELECTIONITEMID, ColumnType.Numeric)

            ' Each combo column names a reference-data key property and a display property, so the
            ' stored value is the ID while the shown text comes from the display field; for
            ' products that is the name-and-code field.
            ProductSelectionItemGrid_Columns.ProductTypeID = New GridColumn(ProductSelectionItem.Fields.PRODUCTTYPEID, ColumnType.Combo, "Product Type", Nothing, PinnedColumnPosition.None, PermissionType.All, False, False, False, False, Nothing, Nothing, Nothing, "Products", referenceData_primaryKeyPropertyName:=ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPEID, referenceData_displayValuePropertyName:=ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPENAME)
            ProductSelectionItemGrid_Columns.ProductID = New GridColumn(ProductSelectionItem.Fields.PRODUCTID, ColumnType.Combo, "Product", Nothing, PinnedColumnPosition.None, PermissionType.All, False, False, False, True, Nothing, Nothing, Nothing, "Products", referenceData_primaryKeyPropertyName:=Product_SimpleList.Fields.PRODUCTID, referenceData_displayValuePropertyName:=Product_SimpleList.Fields.PRODUCTNAMEANDCODE)
            ProductSelectionItemGrid_Columns.ProductOptionID = New GridColumn(ProductSelectionItem.Fields.PRODUCTOPTIONID, ColumnType.Combo, "Product Option", Nothing, PinnedColumnPosition.None, PermissionType.All, False, False, False, False, Nothing, Nothing, Nothing, "Products", referenceData_primaryKeyPropertyName:=ZALRONOR.Common.DAL.Silos.ProductOption.Fields.PRODUCTOPTIONID, referenceData_displayValuePropertyName:=ZALRONOR.Common.DAL.Silos.ProductOption.Fields.PRODUCTOPTIONNAME)

            ' A checkbox column, 60 wide and centred, with PermissionType.Hide where the combo
            ' columns use All.
            ProductSelectionItemGrid_Columns.IsConsumable = New GridColumn(ProductSelectionItem.Fields.ISCONSUMABLE, ColumnType.CheckBox, "Cons?", 60, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, "Products", horizontalAlignment:=ContentAlignment.MiddleCenter)

            ' The header splits over two lines via vbCrLf. The custom numeric format groups
            ' thousands, keeps at least one integer digit and shows up to three decimals, so
            ' 1234.5 renders as "1,234.5" and 0.25 as "0.25".
            ProductSelectionItemGrid_Columns.ItemQty = New GridColumn(ProductSelectionItem.Fields.ITEMQTY, ColumnType.Numeric, "Item" & vbCrLf & "Qty", 90, PinnedColumnPosition.None, PermissionType.All, False, False, False, True, Nothing, 0, 1E+11, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3")

            ' Uses ColumnType.Unlinked like the error columns, though its name is a
            ' ProductSelectionItem field constant, and PermissionType.Hide like the consumable
            ' column.
            ProductSelectionItemGrid_Columns.LastUpdatedText = New GridColumn(ProductSelectionItem.Fields.LASTUPDATEDTEXT, ColumnType.Unlinked, "Last Updated By", Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, 25, Nothing, Nothing, "Products")

            ' Caption "X" at width 21, pinned right so it stays in view while the other columns
            ' scroll.
            ProductSelectionItemGrid_Columns.DeleteButton = New GridColumn("PRODUCTSELECTIONITEMGRID_DELETEBUTTON", ColumnType.Button, "X", 21, PinnedColumnPosition.Right, PermissionType.All, False, True, False, False, Nothing, Nothing, Nothing, "Products")


            ' Built only after every column is assigned, so any read of the Shared column
            ' properties during grid construction finds them set; PRODUCTSELECTIONITEMID is passed
            ' as the row key, the same field as the primary key column.
            ProductSelectionItemGrid = New Grid(
                    "ProductSelectionItemGrid",
                    GetType(ProductSelectionItemGrid_Columns),
                    ProductSelectionItem.Fields.PRODUCTSELECTIONITEMID,
                    PermissionType.All,
                    False, False, False, False, False, False,
                    "Products",
                    True,
                    Nothing, Nothing, Nothing,
                    False, False
                )

#End Region

#Region " Additional UI Field Definitions "


            ' Tab Strip
            Tabs = New TabStrip(
                    New List(Of Tab)({
                            MainTab,
                            ProductSelectionItemTab
                        }),
                    "Main"
                    )
            ' The strip is built after both tabs exist, and its "Main" argument matches
            ' MainTab.Name; this call then hands it the stored configuration, the only use of _cfg
            ' in this class.
            Tabs.UseCustomKeyHandlers(_cfg)


#End Region

        End Sub

#End Region

    End Class
End Namespace
