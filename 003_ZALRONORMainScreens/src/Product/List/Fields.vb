' Builds every label, button, filter input, tab and grid column of the product list screen in one
' constructor and exposes them as properties, some through the IFields interface. The constructor
' works in a fixed order: the screen id and configuration first, then the header labels, the
' filter panel, the tabs and action buttons, the filter inputs, the grid columns, the grid itself
' and finally the tab strip. Grid columns are Shared properties of the nested Grid_Columns
' structure, so every Fields instance uses the same column objects. Access is tied to security
' groups such as "Products", and decorative labels and filter inputs are marked
' PermissionType.NotApplicable.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace Product.List

    ''' <summary>
    ''' Holds the control definitions only; it wires up no events and loads no data. The properties
    ''' marked Implements IFields are the common screen pieces (header, filter panel, screen id).
    ''' Grid, tabs, action buttons and filter inputs are plain public properties specific to the
    ''' product list.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' holds the configuration state object
        ''' </summary>
        Private ReadOnly _cfg As Base.Configuration

        ''' <summary>
        ''' builds the filters, tabs, and grids for the PRODUCT LIST SCREEN
        ''' </summary>
        ''' <param name="configuration">configuration object</param>
        Sub New(ByVal configuration As Base.Configuration)
            ' AppScreenID is an Integer? required by IFields; it is set before anything else so
            ' the screen id is in place as soon as the object exists.
            AppScreenID = 2265
            ' The configuration is stored before any control is built because
            ' Tabs.UseCustomKeyHandlers at the end of the constructor reads _cfg; assigning it
            ' later would pass Nothing to that call.
            _cfg = configuration

#Region "Top Header"

            ' Header title with fixed white text; the font is requested from StyleHelper.GetFont
            ' with size 14 and both flags False, matching the filter panel headings.
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Products"
            }
            ' Subtitle gets a font and yellow colour but no caption here, so it starts empty until
            ' a caption is assigned to it.
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }
            ' The caption is concatenated once at construction, e.g. a display name and role give
            ' "<name> - <role>", so it shows the user current at that moment and is not refreshed
            ' if WFSV.CurrentUser changes later; WFSV.CurrentUser must be set before this
            ' constructor runs, or reading its members throws. AutoSize is off with TopRight
            ' alignment, so the text stays right-aligned within whatever size the layout gives it.
            HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

#End Region

#Region "Filter Panel"

            ' Two copies of the "Filters" heading: one for the expanded panel and one drawn
            ' vertically for the collapsed panel, so each state has its own label instance.
            FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            ' Collapse ("<<") and expand (">>") buttons share the 29 pixel height used by every
            ' button in this file, keeping the filter panel and toolbar rows aligned.
            FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
            ' The ampersand marks the access letter, F for Filter here and l for Clear on the next
            ' line.
            FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}
            ' Validation label starts with an empty caption and uses a bold size 8 font in a pale
            ' yellow (RGB 255, 247, 91) so messages stand out on the panel.
            Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' The three filter panel labels are marked NotApplicable, taking them out of
            ' design-time permission handling; the collapse, expand, filter and clear buttons are
            ' left at their defaults.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.NotApplicable
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.NotApplicable
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.NotApplicable

#End Region

#Region "Grid"

            ' The tab Name "Grid" must match the default tab name passed to the TabStrip at the
            ' end of the constructor; renaming one without the other breaks that default
            ' selection.
            GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "Grid", .Caption = "Products"}
            GridTab.ControlPermissions.SecurityGroup = "Products"

            ' Report tab shares the "Products" security group with the grid tab, so both tabs are
            ' governed by the same group.
            ReportTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "Report", .Caption = "Report"}
            ReportTab.ControlPermissions.SecurityGroup = "Products"

            ' IsDataAction is set on both add buttons, unlike the filter panel buttons, and both
            ' are tied to the "Products" group; the Name values are the identifiers the buttons
            ' carry, separate from their captions.
            AddProductButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Add Product", .Name = "AddProduct", .Height = 29, .IsDataAction = True}
            AddProductButton.ControlPermissions.SecurityGroup = "Products"
            ' Same settings as AddProductButton except its name and caption, whose access letter
            ' is i.
            AddProductSelectionButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "Add Product K&it", .Name = "AddProductSelection", .Height = 29, .IsDataAction = True}
            AddProductSelectionButton.ControlPermissions.SecurityGroup = "Products"

            ' Each filter input follows one pattern: IsFilter True, a Name equal to its property
            ' name, height 23 (smaller than the 29 of buttons), NotApplicable design permission,
            ' and a white caption label with the same NotApplicable setting.
            ProductTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ProductTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NotApplicable
            ProductTypeIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Product Type:"}
            ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NotApplicable

            ' Supplier filter combo box, built with the same filter pattern as the product type
            ' combo.
            SupplierIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "SupplierIDFilterComboBox", .IsFilter = True, .Height = 23}
            SupplierIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NotApplicable
            SupplierIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Supplier:"}
            SupplierIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NotApplicable

            ' Check box filter for consumable products; it has no caption of its own, the text
            ' comes from its separate label.
            IsConsumableFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsConsumableFilterCheckBox", .IsFilter = True, .Height = 23}
            IsConsumableFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.NotApplicable
            IsConsumableFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Consumable?:"}
            IsConsumableFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NotApplicable

            ' Free-text search uses a NonMaskedTextBox, so the input has no mask applied, unlike a
            ' masked text box.
            DBSearchTextFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
            DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.NotApplicable
            DBSearchTextFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Search:"}
            DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NotApplicable

            ' Active-only check box filter, last of the five filter inputs; like the others it is
            ' only created here and not added to any container in this file.
            IsActiveFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
            IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.NotApplicable
            IsActiveFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Active Only?:"}
            IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NotApplicable

#Region "Grid"

            ' Six bookkeeping columns, named by literal strings rather than DAL field constants,
            ' all Text type, Hidden and with no header or security group; they carry per-row state
            ' alongside the product data.
            Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Differs from the other bookkeeping columns only in passing 21 and pinning to the
            ' left, so when shown it stays at the row start while the grid scrolls sideways.
            Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' These two hidden check box columns must be created before GridDropdownButton, whose
            ' menu items receive them as arguments; Shared properties read before assignment are
            ' Nothing, so moving these lines below the dropdown column would pass Nothing instead.
            Grid_Columns.IsNotProductSelection = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.Product_List.Fields.ISNOTPRODUCTSELECTION, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsProductSelection = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.Product_List.Fields.ISPRODUCTSELECTION, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Key and foreign-key ids are kept as hidden numeric columns so their values travel
            ' with each row without being displayed; ProductID is also the key field given to the
            ' Grid.
            Grid_Columns.ProductID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.Product_List.Fields.PRODUCTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductTypeID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.Product_List.Fields.PRODUCTTYPEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SupplierID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.Product_List.Fields.SUPPLIERID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Visible columns differ from the hidden ones by passing a header text,
            ' PermissionType.Standard and the "Products" group; vbCrLf splits this header over two
            ' lines, "Product" and "No". Read as a .NET custom numeric format, the all-# pattern
            ' prints 1250 as "1250" with no grouping separators.
            Grid_Columns.ProductNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.Product_List.Fields.PRODUCTNO, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, "Product" & vbCrLf & "No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, "Products", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
            Grid_Columns.ProductName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.Product_List.Fields.PRODUCTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Product Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, 50, Nothing, Nothing, "Products", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The column bound to the PRODUCTCODE field is headed "Supplier Code"; the header text
            ' and the field name are independent, so renaming one does not affect the other.
            Grid_Columns.ProductCode = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.Product_List.Fields.PRODUCTCODE, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Supplier Code", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, 50, Nothing, Nothing, "Products", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.Product_List.Fields.PRODUCTTYPENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Product Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, 25, Nothing, Nothing, "Products", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The SHORTNOTES field is the visible "Description" column, while the longer NOTES
            ' field on the next line stays hidden.
            Grid_Columns.ShortNotes = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.Product_List.Fields.SHORTNOTES, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Description", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, 103, Nothing, Nothing, "Products", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Notes = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.Product_List.Fields.NOTES, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Boolean flags use check box columns centred in the cell with a width of 60, the same
            ' as the "Active?" column.
            Grid_Columns.IsConsumable = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.Product_List.Fields.ISCONSUMABLE, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, "Cons?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, "Products", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DefaultStockLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.Product_List.Fields.DEFAULTSTOCKLOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Default Product" & vbCrLf & "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, 50, Nothing, Nothing, "Products", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Read as a .NET custom numeric format, this pattern groups thousands and keeps up to
            ' three decimals, with the 0 before the point forcing a leading zero: 1234.5 prints as
            ' "1,234.5" and 0.25 as "0.25", while 1234.56789 rounds to "1,234.568".
            Grid_Columns.TargetQty = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.Product_List.Fields.TARGETQTY, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, "Target" & vbCrLf & "Stock Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, "Products", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            Grid_Columns.IsActive = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.Product_List.Fields.ISACTIVE, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, "Products", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The dropdown column is pinned right and belongs to the "Universal Full Access"
            ' group, while each menu item names its own group ("Products" or "Product Prices").
            ' The two product items receive the selection flag columns IsProductSelection and
            ' IsNotProductSelection, so they depend on those columns existing; the supplier prices
            ' item passes Nothing there.
            Grid_Columns.GridDropdownButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GridDropdownButton", RalnoRo.WinForms.Controls.Grids.ColumnType.DropDownButton, "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing,
                New List(Of RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem) From {
                    New RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITPRODUCTSELECTIONBUTTON", "Selection >>", Nothing, "GridDropdownButton", "Products", False, False, RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsProductSelection),
                    New RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_VIEWSUPPLIERPRODUCTBUTTON", "Supplier Prices >>", Nothing, "GridDropdownButton", "Product Prices", False, False, RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                    New RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITPRODUCTBUTTON", "Product >>", Nothing, "GridDropdownButton", "Products", True, False, RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsNotProductSelection)
                }, Nothing, Nothing, Nothing)

            ' Built after every column property is assigned; the grid receives the Grid_Columns
            ' type rather than column instances, PRODUCTID as the key field and "Products" as its
            ' group. Reordering this above the column assignments would leave those Shared
            ' properties Nothing at the moment the grid is created.
            Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), ZALRONOR.Common.DAL.Silos.Product_List.Fields.PRODUCTID, PermissionType.NotApplicable, False, False, False, False, True, False, "Products", False, Nothing, Nothing, Nothing, False, False)

#End Region

#End Region

#Region "Tabs"

            ' The tab order in the list sets GridTab before ReportTab, and the second argument
            ' "Grid" names the default tab by GridTab.Name.
            Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({GridTab, ReportTab}), "Grid")
            ' Relies on _cfg assigned at the top of the constructor.
            Tabs.UseCustomKeyHandlers(_cfg)

#End Region

        End Sub

        'GRID VARIABLES
#Region "Grid Variables"

        ''' <summary>
        ''' Not part of IFields; holds the product grid created near the end of the constructor.
        ''' </summary>
        Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' The column properties are Shared, so constructing a second Fields instance reassigns
        ''' them and every instance then sees the newest column objects; the structure itself holds
        ''' no instance data. The Grid is given this type, so its property list defines the grid's
        ''' columns.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' Bookkeeping columns for validity, change, deletion and error state; all are hidden.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Selection flags; besides being hidden grid columns, they are passed to the dropdown
            ''' menu items.
            ''' </summary>
            Public Shared Property IsNotProductSelection As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsProductSelection As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property SupplierID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductNo As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductCode As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ShortNotes As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property Notes As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsConsumable As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DefaultStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TargetQty As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsActive As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Only column here with a menu, a right pin and the "Universal Full Access" group.
            ''' </summary>
            Public Shared Property GridDropdownButton As RalnoRo.WinForms.Controls.Grids.GridColumn

        End Structure

#End Region

        'CONTROLS, TABS OR PANELS
#Region "Controls, Tabs or Panels"

        'Top Header
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
        ''' <summary>
        ''' Set in the constructor with no caption, so it displays nothing until a caption is
        ''' assigned.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

        'Filter Panel
        Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.FilterPanelClearButton
        ''' <summary>
        ''' Like the other filter panel members, implemented for IFields so the screen's common
        ''' filter panel can reach it through the interface.
        ''' </summary>
        Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.FilterPanelFilterButton
        Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.FilterPanelExpandedFilterLabel
        Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.FilterPanelCollapsedFilterLabel
        Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.FilterPanelCollapseButton
        Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.FilterPanelExpandButton
        Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.Filter_ValidationLabel

        'Screen and Security Actions
        Public Property AppScreenID As Integer? Implements IFields.AppScreenID

        ' Tabs
        Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
        Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property ReportTab As RalnoRo.WinForms.Layout.Tabs.Tab

        ''' <summary>
        ''' Unlike every other control property, the constructor never assigns this report, so it is
        ''' Nothing until a caller sets it.
        ''' </summary>
        Public Property Report_TabReport As ZALRONOR.Common.Reports.Product.Excel.Report
        ''' <summary>
        ''' The two add buttons and the filter inputs below are not part of IFields; they are
        ''' reached through this class directly.
        ''' </summary>
        Public Property AddProductButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property AddProductSelectionButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Each filter input is paired with a caption label property; both are assigned in the
        ''' constructor.
        ''' </summary>
        Public Property ProductTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ProductTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property SupplierIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property SupplierIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsConsumableFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsConsumableFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property DBSearchTextFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsActiveFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsActiveFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' A plain Boolean with no control behind it; the constructor never sets it, so it starts
        ''' False.
        ''' </summary>
        Public Property IsNotProductSelectionFilter As Boolean

#End Region

    End Class
End Namespace
