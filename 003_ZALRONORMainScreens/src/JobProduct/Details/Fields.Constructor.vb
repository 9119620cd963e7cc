Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition
Imports Silos = ZALRONOR.Common.DAL.Silos

Namespace JobProduct.Details
Partial Public Class Fields

    ''' <summary>
    ''' Builds every control, tab, grid column and grid of the Bill of Materials screen, as the
    ''' View lays them out and the BusinessLogic and DataBinder read them. The two report tabs get
    ''' their reports from the DataBinder. "Bill of Materials" is the security group throughout.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)

        ' Must be assigned first, because the last step passes _cfg to Tabs.UseCustomKeyHandlers
        ' once the tab strip exists.
        _cfg = configuration
        ' A single constant, so every tab, button and visible column below is placed in the same
        ' security group by passing SG.
        Const SG As String = "Bill of Materials"

        ' Header fonts use StyleHelper.GetFont with a 14 pt title and a 12 pt yellow subtitle; the
        ' subtitle starts with no caption.
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Bill of Materials"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}
        ' The caption is built once at construction, as the user's display name, " - ", then the
        ' role, so it will not change if the current user changes later.
        HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White}
        FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        ' Panel buttons are 29 high, while the in-screen buttons made by NewButton are 23.
        FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
        ' The ampersand in these captions follows the WinForms convention for marking an access
        ' key.
        FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
        ' Bold 8 pt in a pale yellow from the RGB values; the caption starts empty.
        Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8.0F, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' Tabs: the names are the keys the View adds them under and Constants holds.
        MainTab = NewTab(TAB_MAIN, "Bill of Materials", SG)
        ' Each tab goes through NewTab, so its name, caption and SG security group are set the
        ' same way; the names are the TAB_ constants.
        JobProduct_TotalTab = NewTab(TAB_JOBPRODUCT_TOTAL, "Totals", SG)
        StockAllocationTab = NewTab(TAB_STOCKALLOCATION, "Stock Allocation", SG)
        BOMCostingReportTab = NewTab(TAB_BOMCOSTINGREPORT, "BOM Costing Report", SG)
        BOMSignOutSheetTab = NewTab(TAB_BOMSIGNOUTSHEET, "BOM Sign Out Sheet", SG)
        BOMCostingTab = NewTab(TAB_BOMCOSTING, "BOM Costing", SG)
        BOMSignOutTab = NewTab(TAB_BOMSIGNOUT, "BOM Sign Out", SG)

        ' Cancel gets no security group and is not a data action; Save is a data action and is
        ' placed in SG on the next lines.
        MainCancelButton = New Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        ' Save is created with object-initializer syntax, so its security group is set on
        ' ControlPermissions after construction, as NewButton also does.
        MainSaveButton.ControlPermissions.SecurityGroup = SG

        ' The last argument is IsDataAction: True for the edit and add buttons, False for the two
        ' that only open another screen (View Production List and New Product).
        EditJobButton = NewButton(Constants.EDITJOBBUTTON, "Edit Job >>", SG, True)
        ViewProductionListButton = NewButton(Constants.VIEWPRODUCTIONLISTBUTTON, "View Production List >>", SG, False)
        EditProductionListButton = NewButton(Constants.EDITPRODUCTIONLISTBUTTON, "Edit Production List >>", SG, True)
        Main_AddJobProductButton = NewButton(Constants.MAIN_ADDJOBPRODUCTBUTTON, "&Add Product", SG, True)
        Main_AddProductSelection_CreateFromJobButton = NewButton(Constants.MAIN_ADDPRODUCTSELECTION_CREATEFROMJOBBUTTON, "Add Product Se&lection", SG, True)
        Main_AddProductButton = NewButton(Constants.MAIN_ADDPRODUCTBUTTON, "New Product >>", SG, False)
        JobProduct_Total_EditReturnToStockListButton = NewButton(Constants.JOBPRODUCT_TOTAL_EDITRETURNTOSTOCKLISTBUTTON, "Return To Stock >>", SG, True)

        ' Filters
        ClientIDFilterComboBox = New ComboBox With {.Name = "ClientIDFilterComboBox", .IsFilter = True, .Height = 23}
        ' NewFilterLabel makes the caption white and gives it Data design permission, matching the
        ' loop below that does the same for the five controls.
        ClientIDFilterComboBox_Label = NewFilterLabel("Client:")
        JobIDFilterComboBox = New ComboBox With {.Name = "JobIDFilterComboBox", .IsFilter = True, .Height = 23}
        JobIDFilterComboBox_Label = NewFilterLabel("Job:")
        ProductTypeIDFilterComboBox = New ComboBox With {.Name = "ProductTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        ProductTypeIDFilterComboBox_Label = NewFilterLabel("Product Type:")
        DBSearchTextFilterTextBox = New NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
        DBSearchTextFilterTextBox_Label = NewFilterLabel("Search:")
        IsNotConsumableFilterCheckBox = New CheckBox With {.Name = "IsNotConsumableFilterCheckBox", .IsFilter = True, .Height = 23}
        IsNotConsumableFilterCheckBox_Label = NewFilterLabel("Exclude Consumables?:")
        ' The five main filters are typed as BaseControl in this array so one loop can set Data
        ' design permission on all of them.
        For Each filterControl As RalnoRo.WinForms.Controls.Base.BaseControl In New RalnoRo.WinForms.Controls.Base.BaseControl() {ClientIDFilterComboBox, JobIDFilterComboBox, ProductTypeIDFilterComboBox, DBSearchTextFilterTextBox, IsNotConsumableFilterCheckBox}
            filterControl.ControlPermissions.DesignPermissionType = PermissionType.Data
        Next

        ' The totals filters are built without the helpers: their labels have no white forecolor
        ' or Data permission, and only the purchase order combo below gets Data permission.
        JobProduct_Total_IsPurchaseReqFilterCheckBox = New CheckBox With {.Name = "JobProduct_Total_IsPurchaseReqFilterCheckBox", .IsFilter = True, .Height = 23}
        JobProduct_Total_IsPurchaseReqFilterCheckBox_Label = New Label With {.Caption = "Purchase Required?:"}
        JobProduct_Total_IsOnOrderFilterCheckBox = New CheckBox With {.Name = "JobProduct_Total_IsOnOrderFilterCheckBox", .IsFilter = True, .Height = 23}
        JobProduct_Total_IsOnOrderFilterCheckBox_Label = New Label With {.Caption = "On Order?:"}
        JobProduct_Total_IsInstockFilterCheckBox = New CheckBox With {.Name = "JobProduct_Total_IsInstockFilterCheckBox", .IsFilter = True, .Height = 23}
        JobProduct_Total_IsInstockFilterCheckBox_Label = New Label With {.Caption = "In Stock?:"}
        StockAllocation_PurchaseOrderIDFilterComboBox = New ComboBox With {.Name = "StockAllocation_PurchaseOrderIDFilterComboBox", .IsFilter = True, .Height = 23}
        ' The only totals-tab filter whose control is given Data design permission.
        StockAllocation_PurchaseOrderIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Data
        StockAllocation_PurchaseOrderIDFilterComboBox_Label = New Label With {.Caption = "Purchase Order:"}

        ' Main grid: the job's products, with their items as child rows.
        SetSystemColumns(GetType(Grid_Columns))
        ' Hidden columns carry no caption or width and are set to PermissionType.Hidden, so they
        ' hold row values without showing them.
        Grid_Columns.ClientID = HiddenColumn(Silos.JobProduct.Fields.CLIENTID, ColumnType.Numeric)
        Grid_Columns.FilterProductTypeID = HiddenColumn(Silos.JobProduct.Fields.FILTERPRODUCTTYPEID, ColumnType.Numeric)
        Grid_Columns.HasProductOption = HiddenColumn(Silos.JobProduct.Fields.HASPRODUCTOPTION, ColumnType.CheckBox)
        Grid_Columns.IsActive = HiddenColumn(Silos.JobProduct.Fields.ISACTIVE, ColumnType.CheckBox)
        Grid_Columns.IsNotConsumable = HiddenColumn(Silos.JobProduct.Fields.ISNOTCONSUMABLE, ColumnType.CheckBox)
        ' These two must be assigned before GridDropdownButton, because its menu items take these
        ' column objects as enabledColumn; Shared reference members default to Nothing, so
        ' assigning them later would pass Nothing.
        Grid_Columns.IsNotProductSelection = HiddenColumn(Silos.JobProduct.Fields.ISNOTPRODUCTSELECTION, ColumnType.CheckBox)
        Grid_Columns.IsProductSelection = HiddenColumn(Silos.JobProduct.Fields.ISPRODUCTSELECTION, ColumnType.CheckBox)
        Grid_Columns.JobID = HiddenColumn(Silos.JobProduct.Fields.JOBID, ColumnType.Numeric)
        Grid_Columns.JobProductID = HiddenColumn(Silos.JobProduct.Fields.JOBPRODUCTID, ColumnType.Numeric)
        Grid_Columns.ProductID = HiddenColumn(Silos.JobProduct.Fields.PRODUCTID, ColumnType.Numeric)
        Grid_Columns.TrafficLightID = HiddenColumn(Silos.JobProduct.Fields.TRAFFICLIGHTID, ColumnType.Numeric)
        ' Product type and product are pinned left, so they stay in view while the other columns
        ' scroll.
        Grid_Columns.ProductTypeName = New GridColumn(Silos.JobProduct.Fields.PRODUCTTYPENAME, ColumnType.Text, "Product Type", 120, PinnedColumnPosition.Left, PermissionType.ReadOnly, SecurityGroup:=SG)
        Grid_Columns.ProductName = New GridColumn(Silos.JobProduct.Fields.PRODUCTNAME, ColumnType.Text, "Product", 200, PinnedColumnPosition.Left, PermissionType.ReadOnly, SecurityGroup:=SG)
        Grid_Columns.ProductCode = New GridColumn(Silos.JobProduct.Fields.PRODUCTCODE, ColumnType.Text, "Code", 100, PinnedColumnPosition.None, PermissionType.ReadOnly, SecurityGroup:=SG)
        ' The only combo column: it stores PRODUCTOPTIONID and shows PRODUCTOPTIONNAME from the
        ' ProductOption silo, and it is editable.
        Grid_Columns.ProductOptionID = New GridColumn(Silos.JobProduct.Fields.PRODUCTOPTIONID, ColumnType.ComboBox, "Option", 150, PinnedColumnPosition.None, PermissionType.Editable, SecurityGroup:=SG, DropDownValueMember:=Silos.ProductOption.Fields.PRODUCTOPTIONID, DropDownDisplayMember:=Silos.ProductOption.Fields.PRODUCTOPTIONNAME)
        ' Required, with a minimum of 0 and shown as n2; for example, 3 is displayed as 3.00.
        Grid_Columns.ItemQty = New GridColumn(Silos.JobProduct.Fields.ITEMQTY, ColumnType.Numeric, "Qty", 70, PinnedColumnPosition.None, PermissionType.Editable, IsRequired:=True, MinimumValue:=0, SecurityGroup:=SG, Alignment:=ContentAlignment.MiddleRight, DisplayFormat:="n2")
        ' Pinned right and marked IsDataAction, like Save, unlike the dropdown button that
        ' follows.
        Grid_Columns.DeleteButton = New GridColumn(GRID_DELETEBUTTON, ColumnType.DeleteButton, "Del", 40, PinnedColumnPosition.Right, PermissionType.Editable, IsButton:=True, IsDataAction:=True, SecurityGroup:=SG)
        ' Item 2 (add option) is the one the state rules hide, so the order is fixed.
        Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 110, PinnedColumnPosition.Right, PermissionType.Editable, IsButton:=True, SecurityGroup:=SG,
            DropDownButtonMenuItems:=New List(Of DropDownButtonMenuItem) From {
                New DropDownButtonMenuItem(GRID_EDITPRODUCTBUTTON, "Product >>", Nothing, "GridDropdownButton", SG, enabledColumn:=Grid_Columns.IsNotProductSelection),
                New DropDownButtonMenuItem(GRID_EDITPRODUCTSELECTIONBUTTON, "Product Selection >>", Nothing, "GridDropdownButton", SG, enabledColumn:=Grid_Columns.IsProductSelection),
                New DropDownButtonMenuItem(GRID_ADDPRODUCTOPTIONBUTTON, "Add Product Option >>", Nothing, "GridDropdownButton", SG, True)})
        ' Child item columns take their names from the JobProductItem silo, not JobProduct.
        Grid_Columns.Child.IsNotConsumable = HiddenColumn(Silos.JobProductItem.Fields.ISNOTCONSUMABLE, ColumnType.CheckBox)
        Grid_Columns.Child.JobID = HiddenColumn(Silos.JobProductItem.Fields.JOBID, ColumnType.Numeric)
        Grid_Columns.Child.JobProductID = HiddenColumn(Silos.JobProductItem.Fields.JOBPRODUCTID, ColumnType.Numeric)
        Grid_Columns.Child.JobProductItemID = HiddenColumn(Silos.JobProductItem.Fields.JOBPRODUCTITEMID, ColumnType.Numeric)
        Grid_Columns.Child.ProductTypeID = HiddenColumn(Silos.JobProductItem.Fields.PRODUCTTYPEID, ColumnType.Numeric)
        ' ReadOnlyColumn gives a text column with no pinning by default, unlike the pinned parent
        ' columns.
        Grid_Columns.Child.ProductTypeName = ReadOnlyColumn(Silos.JobProductItem.Fields.PRODUCTTYPENAME, "Product Type", 120, SG)
        Grid_Columns.Child.ProductName = ReadOnlyColumn(Silos.JobProductItem.Fields.PRODUCTNAME, "Product", 200, SG)
        Grid_Columns.Child.ProductCode = ReadOnlyColumn(Silos.JobProductItem.Fields.PRODUCTCODE, "Code", 100, SG)
        Grid_Columns.Child.ProductOptionName = ReadOnlyColumn(Silos.JobProductItem.Fields.PRODUCTOPTIONNAME, "Option", 150, SG)
        ' NumberColumn sets the width to 70, read-only, right aligned and n2, so child quantities
        ' cannot be edited, unlike the parent Qty.
        Grid_Columns.Child.ItemQty = NumberColumn(Silos.JobProductItem.Fields.ITEMQTY, "Qty", SG)
        ' Each child row gets a pinned-right ">>" button marked IsDataAction.
        Grid_Columns.Child.EditJobProductItemButton = New GridColumn(GRID_EDITJOBPRODUCTITEMBUTTON, ColumnType.Button, ">>", 28, PinnedColumnPosition.Right, PermissionType.Editable, IsButton:=True, IsDataAction:=True, SecurityGroup:=SG)
        ' Keyed on JOBPRODUCTID and editable; the three names after SG's trailing False give the
        ' child key JOBPRODUCTITEMID and the parent and child JOBPRODUCTID columns that link each
        ' item to its product.
        Grid = New Grid(Constants.GRID, GetType(Grid_Columns), Silos.JobProduct.Fields.JOBPRODUCTID, PermissionType.Editable, False, True, True, False, False, False, SG, False,
                        Silos.JobProductItem.Fields.JOBPRODUCTITEMID, Silos.JobProduct.Fields.JOBPRODUCTID, Silos.JobProductItem.Fields.JOBPRODUCTID, False, False)

        ' Totals grid: one row per product of the job, with its production list items as child rows.
        SetSystemColumns(GetType(JobProduct_TotalGrid_Columns))
        ' All these columns read the JobProduct_Total silo's field names.
        JobProduct_TotalGrid_Columns.ClientID = HiddenColumn(Silos.JobProduct_Total.Fields.CLIENTID, ColumnType.Numeric)
        JobProduct_TotalGrid_Columns.IsCurrent = HiddenColumn(Silos.JobProduct_Total.Fields.ISCURRENT, ColumnType.CheckBox)
        JobProduct_TotalGrid_Columns.IsInStock = HiddenColumn(Silos.JobProduct_Total.Fields.ISINSTOCK, ColumnType.CheckBox)
        JobProduct_TotalGrid_Columns.IsNotConsumable = HiddenColumn(Silos.JobProduct_Total.Fields.ISNOTCONSUMABLE, ColumnType.CheckBox)
        JobProduct_TotalGrid_Columns.IsOnOrder = HiddenColumn(Silos.JobProduct_Total.Fields.ISONORDER, ColumnType.CheckBox)
        JobProduct_TotalGrid_Columns.IsPurchaseReq = HiddenColumn(Silos.JobProduct_Total.Fields.ISPURCHASEREQ, ColumnType.CheckBox)
        JobProduct_TotalGrid_Columns.JobID = HiddenColumn(Silos.JobProduct_Total.Fields.JOBID, ColumnType.Numeric)
        JobProduct_TotalGrid_Columns.ProductID = HiddenColumn(Silos.JobProduct_Total.Fields.PRODUCTID, ColumnType.Numeric)
        JobProduct_TotalGrid_Columns.ProductTypeID = HiddenColumn(Silos.JobProduct_Total.Fields.PRODUCTTYPEID, ColumnType.Numeric)
        ' RowNo is the key the totals grid is built on, and it links parent rows to child rows.
        JobProduct_TotalGrid_Columns.RowNo = HiddenColumn(Silos.JobProduct_Total.Fields.ROWNO, ColumnType.Numeric)
        JobProduct_TotalGrid_Columns.TrafficLightID = HiddenColumn(Silos.JobProduct_Total.Fields.TRAFFICLIGHTID, ColumnType.Numeric)
        JobProduct_TotalGrid_Columns.ProductTypeName = ReadOnlyColumn(Silos.JobProduct_Total.Fields.PRODUCTTYPENAME, "Product Type", 120, SG, PinnedColumnPosition.Left)
        JobProduct_TotalGrid_Columns.ProductName = ReadOnlyColumn(Silos.JobProduct_Total.Fields.PRODUCTNAME, "Product", 200, SG, PinnedColumnPosition.Left)
        ' A 5-wide separator pinned left, placed after the two pinned product columns.
        JobProduct_TotalGrid_Columns.PostSeparator40959 = SeparatorColumn("PostSeparator40959", PinnedColumnPosition.Left)
        JobProduct_TotalGrid_Columns.ProductCode = ReadOnlyColumn(Silos.JobProduct_Total.Fields.PRODUCTCODE, "Code", 100, SG)
        JobProduct_TotalGrid_Columns.ProductOptionName = ReadOnlyColumn(Silos.JobProduct_Total.Fields.PRODUCTOPTIONNAME, "Option", 150, SG)
        JobProduct_TotalGrid_Columns.IsConsumable = New GridColumn(Silos.JobProduct_Total.Fields.ISCONSUMABLE, ColumnType.CheckBox, "Consumable?", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, SecurityGroup:=SG, Alignment:=ContentAlignment.MiddleCenter)
        ' vbCrLf splits the header into two lines, here "BOM" over "Qty".
        JobProduct_TotalGrid_Columns.BOMQty = NumberColumn(Silos.JobProduct_Total.Fields.BOMQTY, "BOM" & vbCrLf & "Qty", SG)
        ' MoneyColumn is called without isSummed here, so this grid shows no cost totals, unlike
        ' the BOM Costing grid.
        JobProduct_TotalGrid_Columns.TotalCost = MoneyColumn(Silos.JobProduct_Total.Fields.TOTALCOST, "Total" & vbCrLf & "Cost", SG)
        JobProduct_TotalGrid_Columns.PostSeparator41732 = SeparatorColumn("PostSeparator41732", PinnedColumnPosition.None)
        JobProduct_TotalGrid_Columns.UsedQty = NumberColumn(Silos.JobProduct_Total.Fields.USEDQTY, "Used" & vbCrLf & "Qty", SG)
        JobProduct_TotalGrid_Columns.PurchaseQty = NumberColumn(Silos.JobProduct_Total.Fields.PURCHASEQTY, "Purchase" & vbCrLf & "Qty", SG)
        JobProduct_TotalGrid_Columns.AllocatedCost = MoneyColumn(Silos.JobProduct_Total.Fields.ALLOCATEDCOST, "Allocated" & vbCrLf & "Cost", SG)
        JobProduct_TotalGrid_Columns.RequiredQty = NumberColumn(Silos.JobProduct_Total.Fields.REQUIREDQTY, "Required" & vbCrLf & "Qty", SG)
        JobProduct_TotalGrid_Columns.RequiredCost = MoneyColumn(Silos.JobProduct_Total.Fields.REQUIREDCOST, "Required" & vbCrLf & "Cost", SG)
        ' Pinned right so it sits before the right-pinned Pending and Available quantities.
        JobProduct_TotalGrid_Columns.PreSeparator41135 = SeparatorColumn("PreSeparator41135", PinnedColumnPosition.Right)
        JobProduct_TotalGrid_Columns.PendingQty = NumberColumn(Silos.JobProduct_Total.Fields.PENDINGQTY, "Pending" & vbCrLf & "Qty", SG, PinnedColumnPosition.Right)
        JobProduct_TotalGrid_Columns.AvailableQty = NumberColumn(Silos.JobProduct_Total.Fields.AVAILABLEQTY, "Available" & vbCrLf & "Qty", SG, PinnedColumnPosition.Right)
        ' Not a data action, unlike the child EditProductionListButton below.
        JobProduct_TotalGrid_Columns.ViewStock_TotalButton = New GridColumn(JOBPRODUCT_TOTALGRID_VIEWSTOCK_TOTALBUTTON, ColumnType.Button, "Stock >>", 70, PinnedColumnPosition.Right, PermissionType.Editable, IsButton:=True, SecurityGroup:=SG)
        ' Child columns take their names from the ProductionListItem silo.
        JobProduct_TotalGrid_Columns.Child.IsNotPickToProduction = HiddenColumn(Silos.ProductionListItem.Fields.ISNOTPICKTOPRODUCTION, ColumnType.CheckBox)
        JobProduct_TotalGrid_Columns.Child.IsPickToProduction = HiddenColumn(Silos.ProductionListItem.Fields.ISPICKTOPRODUCTION, ColumnType.CheckBox)
        JobProduct_TotalGrid_Columns.Child.JobID = HiddenColumn(Silos.ProductionListItem.Fields.JOBID, ColumnType.Numeric)
        JobProduct_TotalGrid_Columns.Child.ProductionListID = HiddenColumn(Silos.ProductionListItem.Fields.PRODUCTIONLISTID, ColumnType.Numeric)
        JobProduct_TotalGrid_Columns.Child.ProductionListItemID = HiddenColumn(Silos.ProductionListItem.Fields.PRODUCTIONLISTITEMID, ColumnType.Numeric)
        JobProduct_TotalGrid_Columns.Child.ProductTypeID = HiddenColumn(Silos.ProductionListItem.Fields.PRODUCTTYPEID, ColumnType.Numeric)
        JobProduct_TotalGrid_Columns.Child.RowNo = HiddenColumn(Silos.ProductionListItem.Fields.ROWNO, ColumnType.Numeric)
        JobProduct_TotalGrid_Columns.Child.TrafficLightID = HiddenColumn(Silos.ProductionListItem.Fields.TRAFFICLIGHTID, ColumnType.Numeric)
        JobProduct_TotalGrid_Columns.Child.ProductionListNo = ReadOnlyColumn(Silos.ProductionListItem.Fields.PRODUCTIONLISTNO, "List No", 70, SG)
        ' The only date column; with the dd MMM yyyy format a date shows as, for example, 05 Mar
        ' 2021.
        JobProduct_TotalGrid_Columns.Child.ProductionDate = New GridColumn(Silos.ProductionListItem.Fields.PRODUCTIONDATE, ColumnType.Date, "Production" & vbCrLf & "Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, SecurityGroup:=SG, Alignment:=ContentAlignment.MiddleCenter, DisplayFormat:="dd MMM yyyy")
        JobProduct_TotalGrid_Columns.Child.ProductionListTypeName = ReadOnlyColumn(Silos.ProductionListItem.Fields.PRODUCTIONLISTTYPENAME, "Type", 120, SG)
        JobProduct_TotalGrid_Columns.Child.ProductionListStatusName = ReadOnlyColumn(Silos.ProductionListItem.Fields.PRODUCTIONLISTSTATUSNAME, "Status", 90, SG)
        JobProduct_TotalGrid_Columns.Child.ActualItemQty = NumberColumn(Silos.ProductionListItem.Fields.ACTUALITEMQTY, "Qty", SG)
        JobProduct_TotalGrid_Columns.Child.EditProductionListButton = New GridColumn(JOBPRODUCT_TOTALGRID_EDITPRODUCTIONLISTBUTTON, ColumnType.Button, ">>", 28, PinnedColumnPosition.Right, PermissionType.Editable, IsButton:=True, IsDataAction:=True, SecurityGroup:=SG)
        ' Read-only; the parent key and link are JobProduct_Total ROWNO, matched to
        ' ProductionListItem ROWNO on the child rows, with PRODUCTIONLISTITEMID as the child key.
        JobProduct_TotalGrid = New Grid(Constants.JOBPRODUCT_TOTALGRID, GetType(JobProduct_TotalGrid_Columns), Silos.JobProduct_Total.Fields.ROWNO, PermissionType.ReadOnly, False, False, False, False, False, False, SG, False,
                                        Silos.ProductionListItem.Fields.PRODUCTIONLISTITEMID, Silos.JobProduct_Total.Fields.ROWNO, Silos.ProductionListItem.Fields.ROWNO, False, False)

        ' Stock allocated to the job, line by line of the purchase orders.
        SetSystemColumns(GetType(StockAllocationGrid_Columns))
        ' Stock allocation columns take their names from the StockAllocation silo.
        StockAllocationGrid_Columns.ClientID = HiddenColumn(Silos.StockAllocation.Fields.CLIENTID, ColumnType.Numeric)
        StockAllocationGrid_Columns.JobID = HiddenColumn(Silos.StockAllocation.Fields.JOBID, ColumnType.Numeric)
        StockAllocationGrid_Columns.ProductTypeID = HiddenColumn(Silos.StockAllocation.Fields.PRODUCTTYPEID, ColumnType.Numeric)
        StockAllocationGrid_Columns.PurchaseOrderID = HiddenColumn(Silos.StockAllocation.Fields.PURCHASEORDERID, ColumnType.Numeric)
        StockAllocationGrid_Columns.StockAllocationID = HiddenColumn(Silos.StockAllocation.Fields.STOCKALLOCATIONID, ColumnType.Numeric)
        StockAllocationGrid_Columns.ProductTypeName = ReadOnlyColumn(Silos.StockAllocation.Fields.PRODUCTTYPENAME, "Product Type", 120, SG, PinnedColumnPosition.Left)
        StockAllocationGrid_Columns.ProductName = ReadOnlyColumn(Silos.StockAllocation.Fields.PRODUCTNAME, "Product", 200, SG, PinnedColumnPosition.Left)
        StockAllocationGrid_Columns.ProductOptionName = ReadOnlyColumn(Silos.StockAllocation.Fields.PRODUCTOPTIONNAME, "Option", 150, SG)
        StockAllocationGrid_Columns.ItemQty = NumberColumn(Silos.StockAllocation.Fields.ITEMQTY, "Qty", SG)
        ' An unpinned separator between the product columns and the purchase order columns.
        StockAllocationGrid_Columns.PostSeparator41098 = SeparatorColumn("PostSeparator41098", PinnedColumnPosition.None)
        StockAllocationGrid_Columns.PurchaseOrderLineNoText = ReadOnlyColumn(Silos.StockAllocation.Fields.PURCHASEORDERLINENOTEXT, "PO Line", 90, SG)
        StockAllocationGrid_Columns.SupplierName = ReadOnlyColumn(Silos.StockAllocation.Fields.SUPPLIERNAME, "Supplier", 150, SG)
        StockAllocationGrid_Columns.DeliveryStatusName = ReadOnlyColumn(Silos.StockAllocation.Fields.DELIVERYSTATUSNAME, "Delivery", 90, SG)
        StockAllocationGrid_Columns.ItemPrice = MoneyColumn(Silos.StockAllocation.Fields.ITEMPRICE, "Item" & vbCrLf & "Price", SG)
        StockAllocationGrid_Columns.LinePrice = MoneyColumn(Silos.StockAllocation.Fields.LINEPRICE, "Line" & vbCrLf & "Price", SG)
        StockAllocationGrid_Columns.DeliveryPrice = MoneyColumn(Silos.StockAllocation.Fields.DELIVERYPRICE, "Delivery" & vbCrLf & "Price", SG)
        StockAllocationGrid_Columns.TotalLinePrice = MoneyColumn(Silos.StockAllocation.Fields.TOTALLINEPRICE, "Total" & vbCrLf & "Price", SG)
        ' A ">>" button pinned right that is not a data action.
        StockAllocationGrid_Columns.EditPurchaseOrderButton = New GridColumn(STOCKALLOCATIONGRID_EDITPURCHASEORDERBUTTON, ColumnType.Button, ">>", 28, PinnedColumnPosition.Right, PermissionType.Editable, IsButton:=True, SecurityGroup:=SG)
        ' The three child arguments are Nothing, so this grid has no child rows, and it is keyed
        ' on STOCKALLOCATIONID.
        StockAllocationGrid = New Grid(Constants.STOCKALLOCATIONGRID, GetType(StockAllocationGrid_Columns), Silos.StockAllocation.Fields.STOCKALLOCATIONID, PermissionType.ReadOnly, False, False, False, False, False, False, SG, False, Nothing, Nothing, Nothing, False, False)

        ' The two BOM grids read the totals rows: costs for the one, a sign-out sheet for the other.
        SetSystemColumns(GetType(BOMCostingGrid_Columns))
        ' Reads the same JobProduct_Total fields as the totals grid, but without child rows or
        ' pinning.
        BOMCostingGrid_Columns.ClientID = HiddenColumn(Silos.JobProduct_Total.Fields.CLIENTID, ColumnType.Numeric)
        BOMCostingGrid_Columns.IsCurrent = HiddenColumn(Silos.JobProduct_Total.Fields.ISCURRENT, ColumnType.CheckBox)
        BOMCostingGrid_Columns.IsNotConsumable = HiddenColumn(Silos.JobProduct_Total.Fields.ISNOTCONSUMABLE, ColumnType.CheckBox)
        BOMCostingGrid_Columns.JobID = HiddenColumn(Silos.JobProduct_Total.Fields.JOBID, ColumnType.Numeric)
        BOMCostingGrid_Columns.ProductTypeID = HiddenColumn(Silos.JobProduct_Total.Fields.PRODUCTTYPEID, ColumnType.Numeric)
        BOMCostingGrid_Columns.RowNo = HiddenColumn(Silos.JobProduct_Total.Fields.ROWNO, ColumnType.Numeric)
        BOMCostingGrid_Columns.TrafficLightID = HiddenColumn(Silos.JobProduct_Total.Fields.TRAFFICLIGHTID, ColumnType.Numeric)
        BOMCostingGrid_Columns.ProductTypeName = ReadOnlyColumn(Silos.JobProduct_Total.Fields.PRODUCTTYPENAME, "Product Type", 120, SG)
        BOMCostingGrid_Columns.ProductName = ReadOnlyColumn(Silos.JobProduct_Total.Fields.PRODUCTNAME, "Product", 200, SG)
        BOMCostingGrid_Columns.ProductOptionName = ReadOnlyColumn(Silos.JobProduct_Total.Fields.PRODUCTOPTIONNAME, "Option", 150, SG)
        BOMCostingGrid_Columns.BOMQty = NumberColumn(Silos.JobProduct_Total.Fields.BOMQTY, "BOM" & vbCrLf & "Qty", SG)
        ' isSummed True adds a Sum summary formatted {0:n2}; for example, rows of 10.50 and 4.25
        ' show 14.75.
        BOMCostingGrid_Columns.TotalCost = MoneyColumn(Silos.JobProduct_Total.Fields.TOTALCOST, "Total" & vbCrLf & "Cost", SG, True)
        BOMCostingGrid_Columns.UsedQty = NumberColumn(Silos.JobProduct_Total.Fields.USEDQTY, "Used" & vbCrLf & "Qty", SG)
        BOMCostingGrid_Columns.AvailableQty = NumberColumn(Silos.JobProduct_Total.Fields.AVAILABLEQTY, "Available" & vbCrLf & "Qty", SG)
        BOMCostingGrid_Columns.PurchaseQty = NumberColumn(Silos.JobProduct_Total.Fields.PURCHASEQTY, "Purchase" & vbCrLf & "Qty", SG)
        BOMCostingGrid_Columns.AllocatedCost = MoneyColumn(Silos.JobProduct_Total.Fields.ALLOCATEDCOST, "Allocated" & vbCrLf & "Cost", SG, True)
        BOMCostingGrid_Columns.RequiredQty = NumberColumn(Silos.JobProduct_Total.Fields.REQUIREDQTY, "Required" & vbCrLf & "Qty", SG)
        BOMCostingGrid_Columns.RequiredCost = MoneyColumn(Silos.JobProduct_Total.Fields.REQUIREDCOST, "Required" & vbCrLf & "Cost", SG, True)
        BOMCostingGrid = New Grid(Constants.BOMCOSTINGGRID, GetType(BOMCostingGrid_Columns), Silos.JobProduct_Total.Fields.ROWNO, PermissionType.ReadOnly, False, False, False, False, False, False, SG, False, Nothing, Nothing, Nothing, False, False)
        ' A caption label for this grid, built alongside it.
        BOMCostingGrid_Label = New Label With {.Caption = "BOM Costing"}

        ' The sign-out grid reuses the totals fields but keeps only the identity, option and
        ' available columns plus two blank-text columns.
        SetSystemColumns(GetType(BOMSignOutGrid_Columns))
        BOMSignOutGrid_Columns.ClientID = HiddenColumn(Silos.JobProduct_Total.Fields.CLIENTID, ColumnType.Numeric)
        BOMSignOutGrid_Columns.IsCurrent = HiddenColumn(Silos.JobProduct_Total.Fields.ISCURRENT, ColumnType.CheckBox)
        BOMSignOutGrid_Columns.IsNotConsumable = HiddenColumn(Silos.JobProduct_Total.Fields.ISNOTCONSUMABLE, ColumnType.CheckBox)
        BOMSignOutGrid_Columns.JobID = HiddenColumn(Silos.JobProduct_Total.Fields.JOBID, ColumnType.Numeric)
        BOMSignOutGrid_Columns.ProductTypeID = HiddenColumn(Silos.JobProduct_Total.Fields.PRODUCTTYPEID, ColumnType.Numeric)
        BOMSignOutGrid_Columns.RowNo = HiddenColumn(Silos.JobProduct_Total.Fields.ROWNO, ColumnType.Numeric)
        BOMSignOutGrid_Columns.TrafficLightID = HiddenColumn(Silos.JobProduct_Total.Fields.TRAFFICLIGHTID, ColumnType.Numeric)
        BOMSignOutGrid_Columns.ProductTypeName = ReadOnlyColumn(Silos.JobProduct_Total.Fields.PRODUCTTYPENAME, "Product Type", 120, SG)
        BOMSignOutGrid_Columns.ProductName = ReadOnlyColumn(Silos.JobProduct_Total.Fields.PRODUCTNAME, "Product", 200, SG)
        BOMSignOutGrid_Columns.ProductOptionName = ReadOnlyColumn(Silos.JobProduct_Total.Fields.PRODUCTOPTIONNAME, "Option", 150, SG)
        BOMSignOutGrid_Columns.AvailableQty = NumberColumn(Silos.JobProduct_Total.Fields.AVAILABLEQTY, "Available" & vbCrLf & "Qty", SG)
        ' Read-only text columns filled from QTYTAKENBLANKTEXT and TAKENBYBLANKTEXT.
        BOMSignOutGrid_Columns.QtyTakenBlankText = ReadOnlyColumn(Silos.JobProduct_Total.Fields.QTYTAKENBLANKTEXT, "Qty Taken", 90, SG)
        BOMSignOutGrid_Columns.TakenByBlankText = ReadOnlyColumn(Silos.JobProduct_Total.Fields.TAKENBYBLANKTEXT, "Taken By", 120, SG)
        ' Like BOMCostingGrid: keyed on ROWNO, read-only and with no child rows.
        BOMSignOutGrid = New Grid(Constants.BOMSIGNOUTGRID, GetType(BOMSignOutGrid_Columns), Silos.JobProduct_Total.Fields.ROWNO, PermissionType.ReadOnly, False, False, False, False, False, False, SG, False, Nothing, Nothing, Nothing, False, False)
        BOMSignOutGrid_Label = New Label With {.Caption = "BOM Sign Out"}

        ' The list gives the seven tabs to the strip in this order, and TAB_MAIN names the main
        ' tab as a separate argument.
        Tabs = New TabStrip(New List(Of Tab) From {MainTab, JobProduct_TotalTab, StockAllocationTab, BOMCostingReportTab, BOMSignOutSheetTab, BOMCostingTab, BOMSignOutTab}, TAB_MAIN)
        ' Needs _cfg, which the constructor set first.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' Sets the security group through ControlPermissions after the object initializer has set the
    ''' name and caption.
    ''' </summary>
    Private Shared Function NewTab(name As String, caption As String, securityGroup As String) As Tab
        Dim t As New Tab With {.Name = name, .Caption = caption}
        t.ControlPermissions.SecurityGroup = securityGroup
        Return t
    End Function

    ''' <summary>
    ''' Every button made here is 23 high; the caller chooses whether it is a data action.
    ''' </summary>
    Private Shared Function NewButton(name As String, caption As String, securityGroup As String, isDataAction As Boolean) As Button
        Dim b As New Button With {.Name = name, .Caption = caption, .Height = 23, .IsDataAction = isDataAction}
        b.ControlPermissions.SecurityGroup = securityGroup
        Return b
    End Function

    ''' <summary>
    ''' Used only for the five main filter captions.
    ''' </summary>
    Private Shared Function NewFilterLabel(caption As String) As Label
        Dim l As New Label With {.ForeColor = Color.White, .Caption = caption}
        l.ControlPermissions.DesignPermissionType = PermissionType.Data
        Return l
    End Function

    ''' <summary>Sets the six row-state columns every grid's Columns structure carries.</summary>
    Private Shared Sub SetSystemColumns(columns As Type)
        ' The only column of the six with a width (21) and left pinning is COLUMN_ERRORBUTTON; all
        ' six are still PermissionType.Hidden.
        For Each name As String In {"COLUMN_ISVALID", "COLUMN_HASCHANGED", "COLUMN_ISDELETED", "COLUMN_ERRORFLAG", "COLUMN_ERRORBUTTON", "COLUMN_ERRORTEXT"}
            ' VB's If operator evaluates only the chosen branch, so each name builds exactly one
            ' column.
            Dim column As GridColumn = If(name = "COLUMN_ERRORBUTTON",
                New GridColumn(name, ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden),
                HiddenColumn(name, ColumnType.Text))
            ' Some structures hold these as Shared properties, Grid_Columns as Shared fields.
            Dim asProperty As Reflection.PropertyInfo = columns.GetProperty(name)
            ' GetProperty finds public properties only; if a structure lacks a public Shared
            ' property or field with one of these six names, GetField returns Nothing and SetValue
            ' throws. Passing Nothing as the target works because the members are Shared.
            If asProperty IsNot Nothing Then asProperty.SetValue(Nothing, column) Else columns.GetField(name).SetValue(Nothing, column)
        Next
    End Sub

    ''' <summary>
    ''' The caption and width are Nothing, and the column is PermissionType.Hidden, with no security
    ''' group.
    ''' </summary>
    Private Shared Function HiddenColumn(name As String, type As ColumnType) As GridColumn
        Return New GridColumn(name, type, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
    End Function

    ''' <summary>
    ''' The pinned argument defaults to None, and the three totals-style grids pass Left for their
    ''' product columns.
    ''' </summary>
    Private Shared Function ReadOnlyColumn(name As String, caption As String, width As Integer, securityGroup As String, Optional pinned As PinnedColumnPosition = PinnedColumnPosition.None) As GridColumn
        Return New GridColumn(name, ColumnType.Text, caption, width, pinned, PermissionType.ReadOnly, SecurityGroup:=securityGroup)
    End Function

    ''' <summary>
    ''' Fixed width of 70, read-only, right aligned and n2; an optional pin is used only for the
    ''' right-pinned totals quantities.
    ''' </summary>
    Private Shared Function NumberColumn(name As String, caption As String, securityGroup As String, Optional pinned As PinnedColumnPosition = PinnedColumnPosition.None) As GridColumn
        Return New GridColumn(name, ColumnType.Numeric, caption, 70, pinned, PermissionType.ReadOnly, SecurityGroup:=securityGroup, Alignment:=ContentAlignment.MiddleRight, DisplayFormat:="n2")
    End Function

    ''' <summary>
    ''' The summary is set only when isSummed is True: Sum with {0:n2}; otherwise None with no
    ''' format. The width is always 80 and the column is never pinned.
    ''' </summary>
    Private Shared Function MoneyColumn(name As String, caption As String, securityGroup As String, Optional isSummed As Boolean = False) As GridColumn
        Return New GridColumn(name, ColumnType.Numeric, caption, 80, PinnedColumnPosition.None, PermissionType.ReadOnly, SecurityGroup:=securityGroup,
                              SummaryType:=If(isSummed, ColumnSummaryType.Sum, ColumnSummaryType.None), SummaryFormat:=If(isSummed, "{0:n2}", Nothing), Alignment:=ContentAlignment.MiddleRight, DisplayFormat:="n2")
    End Function

    ''' <summary>
    ''' A 5-wide read-only column with no caption, used to split column groups; the caller chooses
    ''' the pinning so it stays next to its group.
    ''' </summary>
    Private Shared Function SeparatorColumn(name As String, pinned As PinnedColumnPosition) As GridColumn
        Return New GridColumn(name, ColumnType.Separator, Nothing, 5, pinned, PermissionType.ReadOnly)
    End Function

End Class
End Namespace
