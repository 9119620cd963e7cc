' Builds every control, tab and grid column that a total-stock list screen exposes through
' IFields, and does all of this in the constructor. The constructor runs in a fixed order: header
' labels, filter-panel buttons and labels, the two tabs, the four filter inputs with their
' captions, then the column definitions. Only after all of those does it create the Grid, followed
' by the TabStrip. The column definitions live in Shared properties of Grid_Columns, so every
' Fields instance shares one set, and each new instance overwrites it. The Grid is handed the
' Grid_Columns type rather than a list of columns, so those shared properties must already be
' filled when it is created.
Imports StockFields = ZALRONOR.Common.DAL.Silos.Movement_CurrentTotalStock.Fields
Imports ZALRONOR.Common.Reports.StockTotal.Excel
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace Stock_Total.List
	''' <summary>
	''' Holds no logic beyond construction; every public property is an IFields member, and most are
	''' set once in the constructor.
	''' </summary>
	Public Class Fields
		Implements IFields

		''' <summary>
		''' The three header labels carry the screen title, an empty subtitle and the signed-in
		''' user's name and role.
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
		''' <summary>
		''' Starts with an empty caption and is styled differently from the other filter labels, in
		''' bold with a yellow tint.
		''' </summary>
		Public Property Filter_ValidationLabel As Label Implements IFields.Filter_ValidationLabel
		''' <summary>
		''' Set by a member initializer, which runs before the constructor body, so it already holds
		''' this value while the constructor executes. Being nullable, it can be cleared to Nothing
		''' through the interface.
		''' </summary>
		Public Property AppScreenID As Integer? = 2289 Implements IFields.AppScreenID
		Public Property Tabs As TabStrip Implements IFields.Tabs
		Public Property GridTab As Tab Implements IFields.GridTab
		Public Property ReportTab As Tab Implements IFields.ReportTab
		''' <summary>
		''' Not assigned in the constructor, so it stays Nothing until something sets it through
		''' IFields.
		''' </summary>
		Public Property Report_TabReport As Report Implements IFields.Report_TabReport

		Public Property ProductTypeIDFilterComboBox As ComboBox Implements IFields.ProductTypeIDFilterComboBox
		Public Property ProductTypeIDFilterComboBox_Label As Label Implements IFields.ProductTypeIDFilterComboBox_Label
		Public Property ProductIDFilterComboBox As ComboBox Implements IFields.ProductIDFilterComboBox
		Public Property ProductIDFilterComboBox_Label As Label Implements IFields.ProductIDFilterComboBox_Label
		Public Property DBSearchTextFilterTextBox As NonMaskedTextBox Implements IFields.DBSearchTextFilterTextBox
		Public Property DBSearchTextFilterTextBox_Label As Label Implements IFields.DBSearchTextFilterTextBox_Label
		Public Property HasUnAllocatedStockFilterCheckBox As CheckBox Implements IFields.HasUnAllocatedStockFilterCheckBox
		Public Property HasUnAllocatedStockFilterCheckBox_Label As Label Implements IFields.HasUnAllocatedStockFilterCheckBox_Label

		''' <summary>
		''' Has no control behind it and is not set here, so it starts as Nothing; the matching
		''' LocationID grid column is hidden.
		''' </summary>
		Public Property LocationIDFilter As Integer? Implements IFields.LocationIDFilter

		''' <summary>
		''' Assigned near the end of the constructor, after every Grid_Columns property has been
		''' filled.
		''' </summary>
		Public Property Grid As Grid Implements IFields.Grid

		''' <summary>
		''' Has only Shared properties and no instance members; the structure is used as a type that
		''' the Grid receives. Because the values are Shared, building a second Fields replaces the
		''' columns seen through the first.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn
			Public Shared Property HasUnAllocatedStock As GridColumn

			Public Shared Property LocationID As GridColumn

			Public Shared Property ProductID As GridColumn
			Public Shared Property ProductTypeID As GridColumn
			Public Shared Property TrafficLightID As GridColumn
			Public Shared Property ProductTypeName As GridColumn
			Public Shared Property ProductName As GridColumn
			Public Shared Property ProductCode As GridColumn
			Public Shared Property ProductOptionName As GridColumn
			Public Shared Property IsConsumable As GridColumn
			Public Shared Property ItemCostPrice As GridColumn
			Public Shared Property TotalStockValue As GridColumn
			''' <summary>
			''' Separator column; its name is used as-is as the column key, since no StockFields
			''' constant backs it.
			''' </summary>
			Public Shared Property PreSeparator40429 As GridColumn
			Public Shared Property StockQty As GridColumn
			Public Shared Property AllocatedStockQty As GridColumn
			Public Shared Property UnAllocatedStockQty As GridColumn
			Public Shared Property GridDropdownButton As GridColumn
		End Structure

		''' <summary>
		''' Kept only to configure the TabStrip's custom key handling at the end of the constructor;
		''' it is read-only after that.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Every control property is assigned here, so code reading the IFields members should not
		''' run before construction completes.
		''' </summary>
		Public Sub New(configuration As Configuration)
			_cfg = configuration

			HeaderPanelTitleLabel = New Label With {
					.Font = StyleHelper.GetFont(14.0F, False, False),
					.ForeColor = Drawing.Color.White,
					.Caption = "Total Stock"}
			HeaderPanelSubTitleLabel = New Label With {
					.Font = StyleHelper.GetFont(12.0F, False, False),
					.ForeColor = Drawing.Color.Yellow}
			' The caption is built once from the current user's display name and role joined by "
			' - ". A later change of user is not reflected unless a new Fields is built. AutoSize
			' is off so the TopRight alignment takes effect within the label's own bounds.
			HeaderPanelUserInfoLabel = New Label With {
					.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
					.AutoSize = False,
					.Font = StyleHelper.GetFont(8.25F, False, False),
					.ForeColor = Drawing.Color.White,
					.TextAlignment = Drawing.ContentAlignment.TopRight}

			' The expanded and collapsed labels share the caption "Filters". The collapsed one is
			' rotated vertically so it can sit in a narrow strip.
			FilterPanelExpandedFilterLabel = New Label With {
					.Caption = "Filters",
					.Font = StyleHelper.GetFont(14.0F, False, False),
					.ForeColor = Drawing.Color.White}
			FilterPanelCollapsedFilterLabel = New Label With {
					.Caption = "Filters",
					.Font = StyleHelper.GetFont(14.0F, False, False),
					.ForeColor = Drawing.Color.White,
					.TextOrientation = Orientation.Vertical}

			' The paired collapse and expand buttons use the same height of 29 as the Filter and
			' Clear buttons, keeping the panel's button row even.
			FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
			FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
			FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
			FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

			' FromArgb with 255 as the first argument gives a fully opaque colour, distinct from
			' the plain Yellow used for the subtitle.
			Filter_ValidationLabel = New Label With {
					.Caption = "",
					.Font = StyleHelper.GetFont(8.0F, True, False),
					.ForeColor = Drawing.Color.FromArgb(255, 247, 91)}

			' These three labels, and every filter input and caption below, get the NoDelete
			' design permission; the header labels and panel buttons do not.
			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.NoDelete
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.NoDelete
			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.NoDelete

			' The Name "Grid" must stay equal to the string passed as the TabStrip's second
			' argument at the end of the constructor.
			GridTab = New Tab With {
					.Name = "Grid",
					.Caption = "Total Stock"}
			' Both tabs use the "Stock" security group, the same group the Grid and most columns
			' use.
			GridTab.ControlPermissions.SecurityGroup = "Stock"

			ReportTab = New Tab With {
					.Name = "Report",
					.Caption = "Report"}
			ReportTab.ControlPermissions.SecurityGroup = "Stock"

			' Each filter control's Name repeats its property name, and IsFilter marks it as a
			' filter input. All four filter inputs share a height of 23.
			ProductTypeIDFilterComboBox = New ComboBox With {
					.Name = "ProductTypeIDFilterComboBox",
					.IsFilter = True,
					.Height = 23}
			ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoDelete
			ProductTypeIDFilterComboBox_Label = New Label() With {
					.ForeColor = Drawing.Color.White,
					.Caption = "Product Type:"}
			ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoDelete
			ProductIDFilterComboBox = New ComboBox With {
					.Name = "ProductIDFilterComboBox",
					.IsFilter = True,
					.Height = 23}
			ProductIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoDelete
			ProductIDFilterComboBox_Label = New Label() With {
					.ForeColor = Drawing.Color.White,
					.Caption = "Product:"}
			ProductIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoDelete
			' Free-text filter input; it uses the NonMaskedTextBox type, so no input mask is
			' applied.
			DBSearchTextFilterTextBox = New NonMaskedTextBox With {
					.Name = "DBSearchTextFilterTextBox",
					.IsFilter = True,
					.Height = 23}
			DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.NoDelete
			DBSearchTextFilterTextBox_Label = New Label() With {
					.ForeColor = Drawing.Color.White,
					.Caption = "Search:"}
			DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoDelete
			' A checkbox filter whose caption asks for un-allocated stock only; the grid carries a
			' hidden HasUnAllocatedStock column.
			HasUnAllocatedStockFilterCheckBox = New CheckBox With {
					.Name = "HasUnAllocatedStockFilterCheckBox",
					.IsFilter = True,
					.Height = 23}
			HasUnAllocatedStockFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.NoDelete
			HasUnAllocatedStockFilterCheckBox_Label = New Label() With {
					.ForeColor = Drawing.Color.White,
					.Caption = "Un-Allocated Stock Only?:"}
			HasUnAllocatedStockFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoDelete

			' The six COLUMN_* columns are bookkeeping columns: object-typed, no caption and
			' Hidden permission. COLUMN_ERRORBUTTON alone has a width of 21 and is pinned left.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.[object], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
					False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
					Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.[object], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
					False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
					Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.[object], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
					False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
					Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.[object], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
					False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
					Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.[object], Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden,
					False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
					Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.[object], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
					False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
					Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Data columns are keyed by StockFields constants, so a renamed database field needs
			' only the constant changed. These five are hidden: HasUnAllocatedStock is boolean and
			' the four ID columns are int.
			Grid_Columns.HasUnAllocatedStock = New GridColumn(StockFields.HASUNALLOCATEDSTOCK, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
					False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
					Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.LocationID = New GridColumn(StockFields.LOCATIONID, ColumnType.int, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
					False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
					Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ProductID = New GridColumn(StockFields.PRODUCTID, ColumnType.int, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
					False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
					Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ProductTypeID = New GridColumn(StockFields.PRODUCTTYPEID, ColumnType.int, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
					False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
					Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TrafficLightID = New GridColumn(StockFields.TRAFFICLIGHTID, ColumnType.int, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
					False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
					Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The first visible columns use Full permission and the "Stock" security group. They
			' pass a numeric eleventh argument of 25, 50, 50 and 100 respectively, and no width.
			Grid_Columns.ProductTypeName = New GridColumn(StockFields.PRODUCTTYPENAME, ColumnType.[object], "Product Type", Nothing, PinnedColumnPosition.None, PermissionType.Full,
					False, False, False, False, 25, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing,
					Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ProductName = New GridColumn(StockFields.PRODUCTNAME, ColumnType.[object], "Product", Nothing, PinnedColumnPosition.None, PermissionType.Full,
					False, False, False, False, 50, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing,
					Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The PRODUCTCODE field is shown to users under the caption "Supplier Code".
			Grid_Columns.ProductCode = New GridColumn(StockFields.PRODUCTCODE, ColumnType.[object], "Supplier Code", Nothing, PinnedColumnPosition.None, PermissionType.Full,
					False, False, False, False, 50, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing,
					Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ProductOptionName = New GridColumn(StockFields.PRODUCTOPTIONNAME, ColumnType.[object], "Product Option", Nothing, PinnedColumnPosition.None, PermissionType.Full,
					False, False, False, False, 100, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing,
					Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Unlike the text columns before it, this boolean column sets an explicit width of 60
			' and centres its content.
			Grid_Columns.IsConsumable = New GridColumn(StockFields.ISCONSUMABLE, ColumnType.boolean, "Consumable?", 60, PinnedColumnPosition.None, PermissionType.Full,
					False, False, False, False, Nothing, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing,
					Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' vbCrLf splits the header over two lines, "Item" then "Stock Value", although the
			' field bound is ITEMCOSTPRICE. The two "c2" strings are .NET currency formats with
			' two decimals, so 4.5 displays as 4.50 with the current culture's currency symbol.
			Grid_Columns.ItemCostPrice = New GridColumn(StockFields.ITEMCOSTPRICE, ColumnType.[decimal], "Item" & vbCrLf & "Stock Value", 90, PinnedColumnPosition.None, PermissionType.Full,
					False, False, False, False, Nothing, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing,
					Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
			' The only column summed as currency: rows of 10.50 and 4.25 give a summary of 14.75
			' in "c2" format. It uses the "Stock Value" security group, where the other data
			' columns use "Stock".
			Grid_Columns.TotalStockValue = New GridColumn(StockFields.TOTALSTOCKVALUE, ColumnType.[decimal], "Total" & vbCrLf & "Stock Value", 90, PinnedColumnPosition.None, PermissionType.Full,
					False, False, False, False, Nothing, Nothing, Nothing, "Stock Value", ColumnSummaryType.Sum, "c2", False, Nothing,
					Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
			' A 5-wide separator pinned right; it and the four columns after it in Grid_Columns
			' are all pinned right.
			Grid_Columns.PreSeparator40429 = New GridColumn("PreSeparator40429", ColumnType.separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.Full,
					False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
					Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The three quantity columns are int, summed, and formatted "n0". For example, rows of
			' 1200 and 34 give a summary of 1234, shown as "1,234" under an English culture, with
			' no decimals.
			Grid_Columns.StockQty = New GridColumn(StockFields.STOCKQTY, ColumnType.int, "Total" & vbCrLf & "Stock Qty", 60, PinnedColumnPosition.Right, PermissionType.Full,
					False, False, False, False, Nothing, Nothing, Nothing, "Stock", ColumnSummaryType.Sum, "n0", False, Nothing,
					Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' Allocated quantity, summed and formatted the same way as the total quantity column.
			Grid_Columns.AllocatedStockQty = New GridColumn(StockFields.ALLOCATEDSTOCKQTY, ColumnType.int, "Allocated" & vbCrLf & "Stock Qty", 60, PinnedColumnPosition.Right, PermissionType.Full,
					False, False, False, False, Nothing, Nothing, Nothing, "Stock", ColumnSummaryType.Sum, "n0", False, Nothing,
					Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' Un-allocated quantity, summed and formatted the same way as the two quantity columns
			' before it.
			Grid_Columns.UnAllocatedStockQty = New GridColumn(StockFields.UNALLOCATEDSTOCKQTY, ColumnType.int, "Un-allocated" & vbCrLf & "Stock Qty", 60, PinnedColumnPosition.Right, PermissionType.Full,
					False, False, False, False, Nothing, Nothing, Nothing, "Stock", ColumnSummaryType.Sum, "n0", False, Nothing,
					Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

			' The dropdown column uses NoDelete and the "Universal Full Access" group. Each menu
			' item carries its own ID and security group, and the third uses "Stock Allocation"
			' rather than "Stock". All items name "GridDropdownButton" as their column, so that
			' string must match this column's key.
			Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.NoDelete,
					False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing,
					Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing,
					New Collections.Generic.List(Of DropDownButtonMenuItem) From {
						New DropDownButtonMenuItem("GRID_VIEWSTOCK_MANAGEBUTTON", "Manage Stock >>", Nothing, "GridDropdownButton", "Stock", False, False, DropDownButtonMenuItemType.Normal, Nothing, Nothing),
						New DropDownButtonMenuItem("GRID_VIEWSTOCK_MOVEMENTBUTTON", "Stock History >>", Nothing, "GridDropdownButton", "Stock", False, False, DropDownButtonMenuItemType.Normal, Nothing, Nothing),
						New DropDownButtonMenuItem("GRID_VIEWSTOCKALLOCATION_AVAILABLEBUTTON", "Stock Allocation >>", Nothing, "GridDropdownButton", "Stock Allocation", False, False, DropDownButtonMenuItemType.Normal, Nothing, Nothing)},
					Nothing, Nothing, Nothing)

			' Created after all Grid_Columns properties are assigned, since it takes the
			' structure's type. StockFields.PRODUCTID is passed as a key field name, matching the
			' hidden ProductID column.
			Grid = New Grid("Grid", GetType(Grid_Columns), StockFields.PRODUCTID, PermissionType.NoDelete,
					False, False, True, False, False, False, "Stock", False, Nothing, Nothing, Nothing, False, False)

			' The list order sets GridTab before ReportTab. The "Grid" string matches
			' GridTab.Name.
			Tabs = New TabStrip(New Collections.Generic.List(Of Tab)({GridTab, ReportTab}), "Grid")
			' Must follow the TabStrip's creation; it is the only use of the stored configuration
			' in the constructor.
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub

	End Class

End Namespace
