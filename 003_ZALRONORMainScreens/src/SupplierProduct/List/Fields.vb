' Builds every control and grid column for a screen that lists supplier prices: header labels, a
' collapsible filter panel, filter inputs for supplier, product type, product, search text and
' active-only, a grid tab with save and cancel buttons, and a report tab. Everything is created in
' the single constructor and exposed through properties, partly through IFields and partly as
' screen-specific members for other code to read. Column definitions go into shared properties of
' the nested Grid_Columns structure, and only after all of them are set is the Grid built from
' that structure's type. The tabs, the save button and most columns carry the "Product Prices"
' security group.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.DAL
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace SupplierProduct.List

    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Holds the configuration passed to the constructor. Its only use in this class is at the
        ''' end of the constructor, where it is handed to the tab strip's key handler setup.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Creates the controls in a fixed order: header and filter panel controls, then tabs and
        ''' grid buttons, then filter inputs, then column definitions, and finally the Grid and
        ''' TabStrip that depend on what came before.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            ' AppScreenID is declared as a nullable Integer for IFields, but this constructor
            ' always gives it a value.
            Me.AppScreenID = 2269

            Me._cfg = configuration

            ' The title has a fixed caption. The subtitle label gets a font and colour but no
            ' caption, so its text stays empty unless other code sets it.
            Me.HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Supplier Prices"}
            Me.HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is read from WFSV.CurrentUser once, when the constructor runs, as
            ' display name, " - ", then role. A later change to the current user does not update
            ' this label.
            Me.HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
            ' There are two filter headings with the same caption. The second one is drawn with
            ' vertical text, which suits the narrow strip shown when the panel is collapsed.
            Me.FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            Me.FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            ' The collapse ("<<") and expand (">>") buttons form a pair. All buttons in this class
            ' share a height of 29, while filter inputs use 23.
            Me.FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
            Me.FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
            ' The ampersand in "&Filter", "C&lear", "&Cancel" and "&Save" follows the WinForms
            ' access-key convention, so the letter after it is the mnemonic.
            Me.FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
            Me.FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
            ' The validation label starts with an empty caption, so it shows nothing until text is
            ' assigned. It uses a bold 8-point font in the yellow given by ARGB (255, 247, 91).
            Me.Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' The two filter headings and the validation label get DesignPermissionType Visible,
            ' as every filter input and label below does. The header labels and panel buttons do
            ' not.
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible

            ' The Name "Grid" is the same string passed as the second TabStrip argument at the end
            ' of the constructor. Renaming one without the other breaks that match.
            Me.GridTab = New Tab With {.Name = "Grid", .Caption = "Supplier Prices"}
            ' The grid tab, the report tab and the save button use the "Product Prices" security
            ' group. The cancel button has no security group set.
            Me.GridTab.ControlPermissions.SecurityGroup = "Product Prices"
            ' Both grid buttons set DefaultTabStop to False. Only Save is also marked
            ' IsDataAction.
            Me.GridCancelButton = New Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            Me.GridSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            Me.GridSaveButton.ControlPermissions.SecurityGroup = "Product Prices"

            Me.ReportTab = New Tab With {.Name = "Report", .Caption = "Report"}
            Me.ReportTab.ControlPermissions.SecurityGroup = "Product Prices"

            ' Each filter follows the same pattern: a named input with IsFilter True and height
            ' 23, a white-captioned label beside it, and DesignPermissionType Visible on both. A
            ' new filter should copy all four settings.
            Me.SupplierIDFilterComboBox = New ComboBox() With {.Name = "SupplierIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.SupplierIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            Me.SupplierIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Supplier:"}
            Me.SupplierIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

            Me.ProductTypeIDFilterComboBox = New ComboBox() With {.Name = "ProductTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            Me.ProductTypeIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Product Type:"}
            Me.ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

            Me.ProductIDFilterComboBox = New ComboBox() With {.Name = "ProductIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.ProductIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            Me.ProductIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Product:"}
            Me.ProductIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

            ' The search filter uses NonMaskedTextBox, so the user can type any text, unlike the
            ' combo-box filters above.
            Me.DBSearchTextFilterTextBox = New NonMaskedTextBox() With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
            Me.DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            Me.DBSearchTextFilterTextBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Search:"}
            Me.DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

            ' A single check box for the active-only filter. Its initial checked state is not set
            ' here.
            Me.IsActiveFilterCheckBox = New CheckBox() With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
            Me.IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            Me.IsActiveFilterCheckBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Active Only?:"}
            Me.IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

            ' The six COLUMN_ columns use literal names, not silo field constants. All are hidden
            ' text-box columns with no header. Only COLUMN_ERRORBUTTON differs, with width 21 and
            ' a left pin.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only column pinned to the left. At width 21 it matches the delete button
            ' column pinned on the right.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden data columns take their names from Silos.SupplierProduct.Fields, so they must
            ' match the field names of that data source. The name columns SupplierName,
            ' ProductTypeName and ProductName stay hidden next to the visible ID combo columns.
            Grid_Columns.IsProductActive = New GridColumn(Silos.SupplierProduct.Fields.ISPRODUCTACTIVE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SupplierProductID = New GridColumn(Silos.SupplierProduct.Fields.SUPPLIERPRODUCTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(Silos.SupplierProduct.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SupplierName = New GridColumn(Silos.SupplierProduct.Fields.SUPPLIERNAME, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' In the three ComboBox columns, the two trailing silo fields name an ID and a display
            ' name from a lookup source. For example, the supplier column stores SUPPLIERID and
            ' pairs it with SUPPLIERNAME from Supplier_SimpleList. These are the only columns with
            ' True in both the ninth and tenth flag positions, which BatchSize shares.
            Grid_Columns.SupplierID = New GridColumn(Silos.SupplierProduct.Fields.SUPPLIERID, ColumnType.ComboBox, "Supplier", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, True, True, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.Supplier_SimpleList.Fields.SUPPLIERID, Silos.Supplier_SimpleList.Fields.SUPPLIERNAME, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductTypeName = New GridColumn(Silos.SupplierProduct.Fields.PRODUCTTYPENAME, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductTypeID = New GridColumn(Silos.SupplierProduct.Fields.PRODUCTTYPEID, ColumnType.ComboBox, "Product Type", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, True, True, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.ProductType.Fields.PRODUCTTYPEID, Silos.ProductType.Fields.PRODUCTTYPENAME, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductName = New GridColumn(Silos.SupplierProduct.Fields.PRODUCTNAME, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductID = New GridColumn(Silos.SupplierProduct.Fields.PRODUCTID, ColumnType.ComboBox, "Product", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, True, True, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.Product_SimpleList.Fields.PRODUCTID, Silos.Product_SimpleList.Fields.PRODUCTNAME, Nothing, Nothing, Nothing, Nothing)
            ' The header reads "Supplier Code" over the PRODUCTCODE field. This column and
            ' LastUpdatedText are the only ones with a value in the eleventh argument (50 here, 25
            ' there).
            Grid_Columns.ProductCode = New GridColumn(Silos.SupplierProduct.Fields.PRODUCTCODE, ColumnType.TextBox, "Supplier Code", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, True, 50, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' BatchSize and BatchPrice are the only columns given the pair 0 and an upper number.
            ' 2000000000 fits in an Int32 (max 2147483647), but BatchPrice's 1000000000000 needs
            ' the L suffix because it exceeds that range.
            Grid_Columns.BatchSize = New GridColumn(Silos.SupplierProduct.Fields.BATCHSIZE, ColumnType.Numeric, "Batch Size", 60, PinnedColumnPosition.None, PermissionType.Visible, False, False, True, True, Nothing, 0, 2000000000, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Under the standard .NET format strings, "n0" shows a whole number with group
            ' separators (1234.6 becomes "1,235" in an English culture). "c2" shows currency with
            ' two decimals in the current culture's symbol.
            Grid_Columns.BatchPrice = New GridColumn(Silos.SupplierProduct.Fields.BATCHPRICE, ColumnType.Numeric, "Batch Price", 90, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, True, Nothing, 0, 1000000000000L, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' The vbCrLf splits the header over two lines, "Preferred" and "Supplier?". IsCurrent
            ' and IsActive are the only columns with a non-Nothing eighteenth argument: False
            ' here, True for IsActive.
            Grid_Columns.IsCurrent = New GridColumn(Silos.SupplierProduct.Fields.ISCURRENT, ColumnType.CheckBox, "Preferred" & vbCrLf & "Supplier?", 60, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsActive = New GridColumn(Silos.SupplierProduct.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, True, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' ItemPrice is ReadOnly rather than Visible, so it is shown but not edited. It uses
            ' "c4", four decimal places, unlike BatchPrice's two.
            Grid_Columns.ItemPrice = New GridColumn(Silos.SupplierProduct.Fields.ITEMPRICE, ColumnType.Numeric, "Item Price", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c4", "c4", Nothing)
            ' LastUpdatedText is also ReadOnly, with 25 in the same argument position where
            ' ProductCode has 50.
            Grid_Columns.LastUpdatedText = New GridColumn(Silos.SupplierProduct.Fields.LASTUPDATEDTEXT, ColumnType.TextBox, "Last Updated By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Both button columns use literal GRID_ names and are pinned right. The edit button
            ' checks the "Products" security group, not "Product Prices", so access depends on
            ' permissions for the product screen. It is the only column with True in the seventh
            ' position.
            Grid_Columns.EditProductButton = New GridColumn("GRID_EDITPRODUCTBUTTON", ColumnType.Button, "Product >>", 81, PinnedColumnPosition.Right, PermissionType.Visible, True, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The delete button is the only column with True in the eighth position, and it has a
            ' 21-wide "X" caption.
            Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 21, PinnedColumnPosition.Right, PermissionType.Visible, False, True, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' This must stay after every Grid_Columns assignment, because the grid is given only
            ' the structure's type and reads nothing else from this constructor. SUPPLIERPRODUCTID
            ' is passed as the key field name, the same field as the hidden SupplierProductID
            ' column.
            Me.Grid = New Grid("Grid", GetType(Grid_Columns), Silos.SupplierProduct.Fields.SUPPLIERPRODUCTID, PermissionType.Visible, False, False, True, False, True, False, "Product Prices", True, Nothing, Nothing, Nothing, False, False)
            ' Only the grid and report tabs are included, in that order. "Grid" matches
            ' GridTab.Name.
            Me.Tabs = New TabStrip(New List(Of Tab)({Me.GridTab, Me.ReportTab}), "Grid")
            ' This must come after Tabs is assigned. Moving it earlier would call a method on a
            ' property that is still Nothing.
            Me.Tabs.UseCustomKeyHandlers(Me._cfg)


        End Sub

        ''' <summary>
        ''' The members with Implements clauses satisfy IFields. Shared screen code can reach the
        ''' header, filter panel, tabs and screen ID through that interface without knowing this
        ''' class.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        Public Property FilterPanelClearButton As Button Implements IFields.FilterPanelClearButton
        Public Property FilterPanelFilterButton As Button Implements IFields.FilterPanelFilterButton
        Public Property FilterPanelExpandedFilterLabel As Label Implements IFields.FilterPanelExpandedFilterLabel
        Public Property FilterPanelCollapsedFilterLabel As Label Implements IFields.FilterPanelCollapsedFilterLabel
        Public Property FilterPanelCollapseButton As Button Implements IFields.FilterPanelCollapseButton
        Public Property FilterPanelExpandButton As Button Implements IFields.FilterPanelExpandButton
        Public Property Filter_ValidationLabel As Label Implements IFields.Filter_ValidationLabel
        Public Property AppScreenID As Integer? Implements IFields.AppScreenID
        Public Property Tabs As TabStrip Implements IFields.Tabs
        ''' <summary>
        ''' From here on, the members are specific to this screen and reachable only through the
        ''' concrete class. The tabs and grid buttons are set in the constructor.
        ''' </summary>
        Public Property GridTab As Tab
        Public Property ReportTab As Tab
        Public Property GridSaveButton As Button
        Public Property GridCancelButton As Button


        ''' <summary>
        ''' The constructor does not assign this report, so it stays Nothing until other code sets
        ''' it.
        ''' </summary>
        Public Property Report_TabReport As Common.Reports.SupplierPrice.Excel.Report
        ''' <summary>
        ''' The five filter inputs, each with its label, are all created in the constructor. Other
        ''' code reads their values through these properties.
        ''' </summary>
        Public Property SupplierIDFilterComboBox As ComboBox
        Public Property SupplierIDFilterComboBox_Label As Label
        Public Property ProductTypeIDFilterComboBox As ComboBox
        Public Property ProductTypeIDFilterComboBox_Label As Label
        Public Property ProductIDFilterComboBox As ComboBox
        Public Property ProductIDFilterComboBox_Label As Label
        Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As Label
        Public Property IsActiveFilterCheckBox As CheckBox
        Public Property IsActiveFilterCheckBox_Label As Label


        ''' <summary>
        ''' This flag is not set in this class, so it keeps the Boolean default of False until other
        ''' code assigns it.
        ''' </summary>
        Public Property IsProductActiveFilter As Boolean

        ''' <summary>
        ''' The grid is created last in the constructor, from the Grid_Columns type.
        ''' </summary>
        Public Property Grid As Grid

        ''' <summary>
        ''' Every member is Shared, so all Fields instances share one set of column definitions, and
        ''' each new Fields constructor replaces all of them. The structure has no instance state,
        ''' and its Friend access keeps it within this assembly.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property IsProductActive As GridColumn
            Public Shared Property SupplierProductID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property SupplierName As GridColumn
            Public Shared Property SupplierID As GridColumn
            Public Shared Property ProductTypeName As GridColumn
            Public Shared Property ProductTypeID As GridColumn
            Public Shared Property ProductName As GridColumn
            Public Shared Property ProductID As GridColumn
            Public Shared Property ProductCode As GridColumn
            Public Shared Property BatchSize As GridColumn
            Public Shared Property BatchPrice As GridColumn
            Public Shared Property IsCurrent As GridColumn
            Public Shared Property IsActive As GridColumn
            Public Shared Property ItemPrice As GridColumn
            Public Shared Property LastUpdatedText As GridColumn
            Public Shared Property EditProductButton As GridColumn
            Public Shared Property DeleteButton As GridColumn
        End Structure


    End Class


End Namespace
