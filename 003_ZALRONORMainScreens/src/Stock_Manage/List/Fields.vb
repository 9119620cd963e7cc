' Builds every control of a stock list screen: header labels, filter-panel buttons and inputs, a
' grid tab and a report tab, an add button, and a grid whose columns sit in shared properties of a
' nested structure. The constructor creates all of them in one pass. It fills the column
' properties first, then builds the grid from the structure's type. Last, it builds the tab strip
' from both tabs and attaches key handlers using the configuration it was given. The column
' properties are Shared, so building a second instance replaces the column objects that every
' instance sees.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Entities
Imports ZALRONOR.Common.Screens.Generics.List
Imports ZALRONOR.Common.Controllers.Generics

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base

Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace Stock_Manage.List
	''' <summary>
	''' Holds the screen's controls as properties so list-screen code can reach them through
	''' IFields. The filter combo boxes, the add button, the collapse and expand buttons and the
	''' report object are public here but are not part of that interface.
	''' </summary>
	Public Class Fields
		Implements IFields

#Region " CONSTRUCTOR  "

		''' <summary>
		''' Kept from the constructor; in this class its only use is to set up the tab strip's
		''' custom key handlers, which is the constructor's final step.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#End Region

#Region " ScreenID "
		''' <summary>
		''' Nullable and settable, so the fixed starting value can be replaced after construction.
		''' </summary>
		Public Property AppScreenID As Integer? = 2288 Implements IFields.AppScreenID

#End Region

#Region " Header "

		''' <summary>
		''' Gets a fixed caption in the constructor, while the subtitle label is created with colour
		''' and font only and has no caption.
		''' </summary>
		Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel

#End Region


#Region " Filter "
		''' <summary>
		''' Created together with the filter button; both are 29 high, the same as the collapse and
		''' expand buttons.
		''' </summary>
		Public Property FilterPanelClearButton As Buttons.Button Implements IFields.FilterPanelClearButton

		Public Property FilterPanelFilterButton As Buttons.Button Implements IFields.FilterPanelFilterButton

		''' <summary>
		''' This label and the collapsed one share the caption "Filters"; only the collapsed one is
		''' drawn vertically, which suits a narrow collapsed panel.
		''' </summary>
		Public Property FilterPanelExpandedFilterLabel As Labels.Label Implements IFields.FilterPanelExpandedFilterLabel
		Public Property FilterPanelCollapsedFilterLabel As Labels.Label Implements IFields.FilterPanelCollapsedFilterLabel

		''' <summary>
		''' Unlike the filter buttons above, these two are not exposed through IFields.
		''' </summary>
		Public Property FilterPanelCollapseButton As Buttons.Button
		Public Property FilterPanelExpandButton As Buttons.Button

		''' <summary>
		''' Starts with an empty caption and is hidden at design-permission level like the other
		''' filter labels.
		''' </summary>
		Public Property Filter_ValidationLabel As Labels.Label Implements IFields.Filter_ValidationLabel

#End Region

#Region " Tabs "

		Public Property Tabs As TabStrip Implements IFields.Tabs

		Public Property GridTab As Tab Implements IFields.GridTab

		Public Property ReportTab As Tab Implements IFields.ReportTab
		''' <summary>
		''' The constructor never assigns this property, so it is Nothing until something else sets
		''' it.
		''' </summary>
		Public Property Report_TabReport As Common.Reports.CurrentStock.Excel.Report

#End Region

#Region " Grid Controls "
		''' <summary>
		''' Marked as a data action and placed in the "Stock" security group, the same group as both
		''' tabs and the grid.
		''' </summary>
		Public Property AddStock_AddButton As Buttons.Button

		''' <summary>
		''' Order matters in two places. Every Grid_Columns property is assigned before the grid is
		''' created from that structure's type. Both tabs exist before the tab strip is built from
		''' them.
		''' </summary>
		Public Sub New(configuration As Configuration)
			_cfg = configuration

			HeaderPanelTitleLabel = New Labels.Label() With {
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(),
				.ForeColor = Color.White,
				.Caption = "Manage Stock"
			}

			HeaderPanelSubTitleLabel = New Labels.Label() With {
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(Size:=12),
				.ForeColor = Color.Yellow
			}

			' Caption is read from the current user once, when the object is built, and does not
			' follow a later change of user. AutoSize is off, so the top-right alignment applies
			' within whatever bounds the layout gives the label.
			HeaderPanelUserInfoLabel = New Labels.Label() With {
				.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
				.AutoSize = False,
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(Size:=8.25),
				.ForeColor = Color.White,
				.TextAlignment = ContentAlignment.TopRight
			}

			' Default font and white text; the collapsed label below repeats these and adds
			' vertical orientation.
			FilterPanelExpandedFilterLabel = New Labels.Label() With {
				.Caption = "Filters",
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(),
				.ForeColor = Color.White
			}

			FilterPanelCollapsedFilterLabel = New Labels.Label() With {
				.Caption = "Filters",
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(),
				.ForeColor = Color.White,
				.TextOrientation = Orientation.Vertical
			}

			' Collapse and expand are separate buttons rather than one toggle; each carries its
			' direction as an arrow caption.
			FilterPanelCollapseButton = New Buttons.Button With {.Caption = "<<", .Height = 29}
			FilterPanelExpandButton = New Buttons.Button With {.Caption = ">>", .Height = 29}

			FilterPanelFilterButton = New Buttons.Button() With {.Caption = "&Filter", .Height = 29}
			FilterPanelClearButton = New Buttons.Button() With {.Caption = "C&lear", .Height = 29}

			Filter_ValidationLabel = New Labels.Label() With {.Caption = "", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}

			' Both panel captions and the validation label get the Hidden design permission, as
			' does each filter input and its label further down.
			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

#Region " Tabs "

			' Tab names are the keys the strip uses. "Grid" is the same string passed as the
			' strip's second argument when it is built at the end of the constructor.
			GridTab = New Tab() With {
				.Name = "Grid",
				.Caption = "Manage Stock"
			}

			' Both tabs belong to the "Stock" security group; only their names and captions
			' differ.
			GridTab.ControlPermissions.SecurityGroup = "Stock"

			ReportTab = New Tab() With {
				.Name = "Report",
				.Caption = "Report"
			}
			ReportTab.ControlPermissions.SecurityGroup = "Stock"

			' The name "AddStock_Add" is set explicitly, unlike the filter panel buttons, which
			' are given no name.
			AddStock_AddButton = New Buttons.Button With {.Caption = "&Add Unlisted Stock", .Name = "AddStock_Add", .Height = 29, .IsDataAction = True}
			AddStock_AddButton.ControlPermissions.SecurityGroup = "Stock"


			' Each filter is a pair: an input flagged IsFilter and 23 high, plus a white caption
			' label. Both members of each pair are hidden at design-permission level.
			StockLocationIDFilterComboBox = New ComboBox With {.Name = "StockLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
			StockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
			StockLocationIDFilterComboBox_Label = New Labels.Label With {.ForeColor = Color.White, .Caption = "Stock Location:"}
			StockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

			ProductTypeIDFilterComboBox = New ComboBox With {.Name = "ProductTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
			ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
			ProductTypeIDFilterComboBox_Label = New Labels.Label With {.ForeColor = Color.White, .Caption = "Product Type:"}
			ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden


			ProductIDFilterComboBox = New ComboBox With {.Name = "ProductIDFilterComboBox", .IsFilter = True, .Height = 23}
			ProductIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
			ProductIDFilterComboBox_Label = New Labels.Label With {.ForeColor = Color.White, .Caption = "Product:"}
			ProductIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

			' Free-text search uses a non-masked text box, while the other three filters are combo
			' boxes.
			DBSearchTextFilterTextBox = New NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
			DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
			DBSearchTextFilterTextBox_Label = New Labels.Label With {.ForeColor = Color.White, .Caption = "Search:"}
			DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

#End Region

#Region " Grid "

			' The six COLUMN_ bookkeeping columns have no header text and NotApplicable
			' permission. Only the error button column differs: it is 21 wide and pinned left.
			Grid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Key columns use the data layer's field-name constants as column names, are typed
			' Integer, and have no caption. CurrentStockID is also the grid's key column.
			Grid_Columns.CurrentStockID = New Controls.Grids.GridColumn(Silos.Movement_CurrentStock.Fields.CURRENTSTOCKID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ProductID = New Controls.Grids.GridColumn(Silos.Movement_CurrentStock.Fields.PRODUCTID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ProductTypeID = New Controls.Grids.GridColumn(Silos.Movement_CurrentStock.Fields.PRODUCTTYPEID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.StockLocationID = New Controls.Grids.GridColumn(Silos.Movement_CurrentStock.Fields.STOCKLOCATIONID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Display columns taken from joins are ReadOnly, belong to the "Stock" group and carry
			' a caption. Their eleventh argument differs per column: 50 here, 25 for product type,
			' 100 for product option.
			Grid_Columns.StockLocationName = New Controls.Grids.GridColumn(Silos.Movement_CurrentStock.Fields.STOCKLOCATIONNAME, Controls.Grids.ColumnType.Text, "Stock Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Stock", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ProductTypeName = New Controls.Grids.GridColumn(Silos.Movement_CurrentStock.Fields.PRODUCTTYPENAME, Controls.Grids.ColumnType.Text, "Product Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Stock", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ProductName = New Controls.Grids.GridColumn(Silos.Movement_CurrentStock.Fields.PRODUCTNAME, Controls.Grids.ColumnType.Text, "Product", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Stock", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The caption reads "Supplier Code" although the field constant is PRODUCTCODE, so the
			' header text and the data field name differ.
			Grid_Columns.ProductCode = New Controls.Grids.GridColumn(Silos.Movement_CurrentStock.Fields.PRODUCTCODE, Controls.Grids.ColumnType.Text, "Supplier Code", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Stock", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ProductOptionName = New Controls.Grids.GridColumn(Silos.Movement_CurrentStock.Fields.PRODUCTOPTIONNAME, Controls.Grids.ColumnType.Text, "Product Option", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Stock", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Rendered as a centered checkbox 60 wide instead of text.
			Grid_Columns.IsConsumable = New Controls.Grids.GridColumn(Silos.Movement_CurrentStock.Fields.ISCONSUMABLE, Controls.Grids.ColumnType.CheckBox, "Consumable?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The vbCrLf splits the header over two lines. The column is summed, and "n0" is the
			' .NET format for a whole number with group separators, so 1234 shows as 1,234.
			Grid_Columns.StockQty = New Controls.Grids.GridColumn(Silos.Movement_CurrentStock.Fields.STOCKQTY, Controls.Grids.ColumnType.Integer, "Stock" & vbCrLf & "Item Qty", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

			' An actions column pinned right and 88 wide, with Hidden permission and its own
			' security group, "Universal Full Access". Its four menu items each name this column
			' as their parent and each use the "Stock" group. The history item is the only one
			' with False in the seventh argument; the three edit items pass True.
			Grid_Columns.GridDropdownButton = New Controls.Grids.GridColumn("GridDropdownButton", Controls.Grids.ColumnType.DropDownButton, "Stock Actions", 88, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing,
				New List(Of Controls.Grids.DropDownButtonMenuItem) From {
					New Controls.Grids.DropDownButtonMenuItem("GRID_EDITSTOCK_MOVEBUTTON", "Move Stock", Nothing, "GridDropdownButton", "Stock", False, True, Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing),
					New Controls.Grids.DropDownButtonMenuItem("GRID_EDITSTOCK_SCRAPBUTTON", "Scrap Stock", Nothing, "GridDropdownButton", "Stock", False, True, Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing),
					New Controls.Grids.DropDownButtonMenuItem("GRID_EDITSTOCK_CORRECTIONBUTTON", "Stock Correction", Nothing, "GridDropdownButton", "Stock", False, True, Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing),
					New Controls.Grids.DropDownButtonMenuItem("GRID_VIEWSTOCK_MOVEMENTBUTTON", "Stock History >>", Nothing, "GridDropdownButton", "Stock", False, False, Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing)
				},
				Nothing, Nothing, Nothing)

			' Receives the type of Grid_Columns rather than a list of columns, plus CURRENTSTOCKID
			' as the key field. It therefore depends on the shared column properties already being
			' set above.
			Grid = New Controls.Grids.Grid("Grid", GetType(Grid_Columns), Silos.Movement_CurrentStock.Fields.CURRENTSTOCKID, Security.PermissionType.Hidden, False, False, False, False, False, False, "Stock", False, Nothing, Nothing, Nothing, False, False)

#End Region

			' Tab order here is the order given in the list: GridTab, then ReportTab.
			Tabs = New TabStrip(New List(Of Tab)({GridTab, ReportTab}), "Grid")
			' Uses the stored configuration, so _cfg must be assigned before this call, as it is
			' at the top of the constructor.
			Tabs.UseCustomKeyHandlers(_cfg)

		End Sub

#End Region

#Region " GRID "
		''' <summary>
		''' Declared after the constructor that assigns them; Visual Basic allows members to be used
		''' before their declaration in the class.
		''' </summary>
		Public Property StockLocationIDFilterComboBox As ComboBox

		Public Property StockLocationIDFilterComboBox_Label As Labels.Label

		Public Property ProductTypeIDFilterComboBox As ComboBox

		Public Property ProductTypeIDFilterComboBox_Label As Labels.Label

		Public Property ProductIDFilterComboBox As ComboBox

		Public Property ProductIDFilterComboBox_Label As Labels.Label

		Public Property DBSearchTextFilterTextBox As NonMaskedTextBox


		Public Property DBSearchTextFilterTextBox_Label As Labels.Label


		''' <summary>
		''' The only grid on the screen, exposed through IFields; it is created after all of its
		''' columns exist.
		''' </summary>
		Public Property Grid As Controls.Grids.Grid Implements IFields.Grid

		''' <summary>
		''' Holds no instance data: every member is a Shared property. It works as a column
		''' catalogue that the grid receives by type, and it is visible only within its own
		''' assembly.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
			Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
			Public Shared Property CurrentStockID As Controls.Grids.GridColumn
			Public Shared Property ProductID As Controls.Grids.GridColumn
			Public Shared Property ProductTypeID As Controls.Grids.GridColumn
			Public Shared Property StockLocationID As Controls.Grids.GridColumn

			' Stock Location Joined Column
			Public Shared Property StockLocationName As Controls.Grids.GridColumn

			' Product Type Joined Column
			Public Shared Property ProductTypeName As Controls.Grids.GridColumn

			' Product Joined Columns
			Public Shared Property ProductName As Controls.Grids.GridColumn
			Public Shared Property ProductCode As Controls.Grids.GridColumn
			Public Shared Property ProductOptionName As Controls.Grids.GridColumn

			' Product Fields
			Public Shared Property IsConsumable As Controls.Grids.GridColumn

			''' <summary>
			''' The only column given a summary (a sum) and numeric formats.
			''' </summary>
			Public Shared Property StockQty As Controls.Grids.GridColumn

			' Drop down Button
			Public Shared Property GridDropdownButton As Controls.Grids.GridColumn

		End Structure

#End Region

	End Class
End Namespace
