' Builds the control definitions for a screen that lists production-list items being returned to
' stock. It creates the header and filter-panel labels and buttons, two tabs,
' confirm/discard/navigation buttons, two filter inputs and one editable grid, all in a single
' constructor pass. Each control gets either a security group or a design permission type. The
' grid's columns are stored in shared properties of a nested structure, and the Grid is then built
' from that structure's type. Properties implementing IFields expose the header and filter
' controls; the rest, plus a set of nullable context values, are public for the screen's other
' code.
Imports ZALRONOR.Common.BLL.BDO
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Reports.StockWorks

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Boxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Fields
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.MenuItems
Imports RalnoRo.WinForms.Controls.Panels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Body
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace ReturnToStockList.Details
  Public Class Fields
    Implements IFields

#Region " Constructor "

    ''' <summary>
    ''' Taken from the constructor argument; inside this class its only use is the call to
    ''' Tabs.UseCustomKeyHandlers at the end of construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Creates every control in a fixed order: labels and buttons, then tabs, then filters, then
    ''' grid columns, then the grid and finally the tab strip. That order matters because MainTab
    ''' and ReportTab must exist before they go into the TabStrip list. It also ensures the column
    ''' properties are assigned before the Grid receives their structure's type. WFSV.CurrentUser
    ''' must already be available when this runs, because the user label reads it here.
    ''' </summary>
    Public Sub New(configuration As Configuration)
      _cfg = configuration

      ' Header
      HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Stock Return Items"}
      ' Unlike the title label, the subtitle gets no Caption here, so it starts without text.
      HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
      ' The caption is built once, at construction, by joining DisplayName and UserRole with " -
      ' ". A display name "Operator" with role "Admin" gives "Operator - Admin". The label does
      ' not follow later changes to the current user.
      HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
      .AutoSize = False,
      .Font = StyleHelper.GetFont(8.25F, False, False),
      .ForeColor = Color.White,
      .TextAlignment = ContentAlignment.TopRight}

      ' The expanded and collapsed filter labels share the same caption and font; only the
      ' collapsed one is drawn with vertical text.
      FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
      FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
      FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
      FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
      ' The & in captions follows the WinForms mnemonic convention, marking the next letter as the
      ' access key: F for Filter, L for Clear.
      FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
      FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
      ' Starts with an empty caption in a bold 8-point font, so it shows nothing until validation
      ' text is assigned.
      Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}
      ' These three labels get a design permission type but no SecurityGroup, unlike the tabs and
      ' the action buttons.
      FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyAllowed
      FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyAllowed
      Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyAllowed

      'Main Tab
      MainTab = New Tab With {.Name = "Main", .Caption = "Stock Return Items"}
      ' "Production List" is the group used by both tabs, the save, confirm and discard buttons,
      ' and every visible grid column. Only the two navigation buttons use other groups.
      MainTab.ControlPermissions.SecurityGroup = "Production List"
      ' Cancel and Save both have DefaultTabStop False; only Save is marked as a data action.
      MainCancelButton = New Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
      MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      MainSaveButton.ControlPermissions.SecurityGroup = "Production List"

      'Report Tab
      ReportTab = New Tab With {.Name = "Report", .Caption = "Report"}
      ReportTab.ControlPermissions.SecurityGroup = "Production List"

      ' Confirm and Discard are data actions with explicit Names and the "Production List" group.
      ' The two navigation buttons below are not data actions and each has its own security group.
      ConfirmStockReturnButton = New Button With {.Caption = "Confi&rm Stock Return", .Name = "ConfirmStockReturn", .Height = 29, .IsDataAction = True}
      ConfirmStockReturnButton.ControlPermissions.SecurityGroup = "Production List"
      DiscardStockReturnButton = New Button With {.Caption = "Disc&ard Stock Return", .Name = "DiscardStockReturn", .Height = 29, .IsDataAction = True}
      DiscardStockReturnButton.ControlPermissions.SecurityGroup = "Production List"
      ViewStock_MovementButton = New Button With {.Caption = "Stock H&istory >>", .Name = "ViewStock_Movement", .Height = 29, .IsDataAction = False}
      ViewStock_MovementButton.ControlPermissions.SecurityGroup = "Stock"
      ViewJobProductButton = New Button With {.Caption = "&Bill of Materials >>", .Name = "ViewJobProduct", .Height = 29, .IsDataAction = False}
      ViewJobProductButton.ControlPermissions.SecurityGroup = "Bill of Materials"

      'filters
      ProductTypeIDFilterComboBox = New ComboBox With {.Name = "ProductTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
      ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyAllowed
      ProductTypeIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Product Type:"}
      ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyAllowed

      ' A NonMaskedTextBox is used for free-text search, so entry is not restricted to an input
      ' mask.
      DBSearchTextFilterTextBox = New NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
      DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyAllowed
      DBSearchTextFilterTextBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Search:"}
      DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyAllowed

      'grids 
      ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProductionListItem_ReturnToStockGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' COLUMN_ERRORBUTTON is the only column pinned left and differs from the other hidden
      ' bookkeeping columns by the 21 in its fourth slot.
      ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The key columns take their names from ProductionListItem_ReturnToStock.Fields, are Numeric
      ' and Hidden, and pass "Production List" nowhere. ProductionListItemID uses the same field
      ' constant that the Grid receives below.
      ProductionListItem_ReturnToStockGrid_Columns.ProductionListID = New GridColumn(ProductionListItem_ReturnToStock.Fields.PRODUCTIONLISTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProductionListItem_ReturnToStockGrid_Columns.ProductionListItemID = New GridColumn(ProductionListItem_ReturnToStock.Fields.PRODUCTIONLISTITEMID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProductionListItem_ReturnToStockGrid_Columns.ProductTypeID = New GridColumn(ProductionListItem_ReturnToStock.Fields.PRODUCTTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' TrafficLightID sits under the Display heading of the structure but is still Hidden and
      ' Numeric.
      ProductionListItem_ReturnToStockGrid_Columns.TrafficLightID = New GridColumn(ProductionListItem_ReturnToStock.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The visible read-only columns pass a display string in the third slot and "Production
      ' List" in the fourteenth. The eleventh slot holds 25, 50 and 100 for type, product and
      ' option respectively.
      ProductionListItem_ReturnToStockGrid_Columns.ProductTypeName = New GridColumn(ProductionListItem_ReturnToStock.Fields.PRODUCTTYPENAME, ColumnType.Text, "Product Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProductionListItem_ReturnToStockGrid_Columns.ProductName = New GridColumn(ProductionListItem_ReturnToStock.Fields.PRODUCTNAME, ColumnType.Text, "Product", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProductionListItem_ReturnToStockGrid_Columns.ProductOptionName = New GridColumn(ProductionListItem_ReturnToStock.Fields.PRODUCTOPTIONNAME, ColumnType.Text, "Product Option", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The vbCrLf splits the header over two lines. The format string groups thousands and keeps
      ' up to three decimals, so 1234.5 shows as "1,234.5" and 2 shows as "2".
      ProductionListItem_ReturnToStockGrid_Columns.AvailableQty = New GridColumn(ProductionListItem_ReturnToStock.Fields.AVAILABLEQTY, ColumnType.Numeric, "Used" & vbCrLf & "Prod Qty", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
      ' A Separator column with 5 in its fourth slot, pinned right. It sits between the read-only
      ' AvailableQty and the right-pinned editable columns that follow.
      ProductionListItem_ReturnToStockGrid_Columns.PreSeparator41758 = New GridColumn("PreSeparator41758", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Unlike the ReadOnly display columns, this one uses ReadOnlyAllowed and is pinned right. It
      ' is the only column with numeric values, 0 and 100000000000.0, in the twelfth and
      ' thirteenth slots, and it shares AvailableQty's number format.
      ProductionListItem_ReturnToStockGrid_Columns.ActualItemQty = New GridColumn(ProductionListItem_ReturnToStock.Fields.ACTUALITEMQTY, ColumnType.Numeric, "Stock" & vbCrLf & "Return Qty", 90, PinnedColumnPosition.Right, PermissionType.ReadOnlyAllowed, False, False, False, False, Nothing, 0, 100000000000.0, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
      ' The only ComboBox column and the only one with True in the tenth slot. It passes the
      ' StockLocation id and name field constants in the twentieth and twenty-first slots, while
      ' StockLocationName below stays hidden.
      ProductionListItem_ReturnToStockGrid_Columns.StockLocationID = New GridColumn(ProductionListItem_ReturnToStock.Fields.STOCKLOCATIONID, ColumnType.ComboBox, "To Stock Location", Nothing, PinnedColumnPosition.Right, PermissionType.ReadOnlyAllowed, False, False, False, True, Nothing, Nothing, Nothing, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, ZALRONOR.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, ZALRONOR.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME, Nothing, Nothing, Nothing, Nothing)
      ProductionListItem_ReturnToStockGrid_Columns.StockLocationName = New GridColumn(ProductionListItem_ReturnToStock.Fields.STOCKLOCATIONNAME, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' A Button column captioned "X", pinned right, and the only column with True in the eighth
      ' slot. Its name is a literal string rather than a Fields constant.
      ProductionListItem_ReturnToStockGrid_Columns.DeleteButton = New GridColumn("PRODUCTIONLISTITEM_RETURNTOSTOCKGRID_DELETEBUTTON", ColumnType.Button, "X", 21, PinnedColumnPosition.Right, PermissionType.ReadOnlyAllowed, False, True, False, False, Nothing, Nothing, Nothing, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The Grid receives the column structure's type, not column instances. It also receives the
      ' PRODUCTIONLISTITEMID field constant, the same one behind the hidden ProductionListItemID
      ' column, and "Production List" as its group.
      ProductionListItem_ReturnToStockGrid = New Grid("ProductionListItem_ReturnToStockGrid", GetType(ProductionListItem_ReturnToStockGrid_Columns), ProductionListItem_ReturnToStock.Fields.PRODUCTIONLISTITEMID, PermissionType.ReadOnlyAllowed, False, False, True, False, False, False, "Production List", False, Nothing, Nothing, Nothing, False, False)

      'tabs
      Tabs = New TabStrip(New List(Of Tab)({MainTab, ReportTab}), "Main")
      ' The TabStrip gets both tabs in order plus "Main", which matches MainTab's Name. Custom key
      ' handling is then configured with the stored configuration.
      Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

#End Region

    ''' <summary>
    ''' All members are Shared, so they belong to the type rather than to any Fields instance.
    ''' Constructing a second Fields replaces the column definitions seen through every instance and
    ''' through the Grid built from this type.
    ''' </summary>
    Friend Structure ProductionListItem_ReturnToStockGrid_Columns
      ' INITIALISATION -------------------------------------
      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn

      ' Data --------------------------------------------------------------
      Public Shared Property ProductionListID As GridColumn
      Public Shared Property ProductionListItemID As GridColumn
      Public Shared Property ProductTypeID As GridColumn

      ' Display ----------------------------------------------------------------
      Public Shared Property TrafficLightID As GridColumn
      Public Shared Property ProductTypeName As GridColumn
      Public Shared Property ProductName As GridColumn
      Public Shared Property ProductOptionName As GridColumn
      Public Shared Property AvailableQty As GridColumn
      Public Shared Property PreSeparator41758 As GridColumn
      Public Shared Property ActualItemQty As GridColumn
      Public Shared Property StockLocationID As GridColumn
      Public Shared Property StockLocationName As GridColumn
      Public Shared Property DeleteButton As GridColumn

    End Structure

#Region "Header Fields"

    ''' <summary>
    ''' The header and filter properties implement IFields; each is created in the constructor and
    ''' is not replaced elsewhere in this class.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region "Filter Fields"

    ''' <summary>
    ''' The Clear and Filter buttons appear here in reverse of their construction order, which has
    ''' no effect because each is set by name.
    ''' </summary>
    Public Property FilterPanelClearButton As Button Implements IFields.FilterPanelClearButton
    Public Property FilterPanelFilterButton As Button Implements IFields.FilterPanelFilterButton
    Public Property FilterPanelExpandedFilterLabel As Label Implements IFields.FilterPanelExpandedFilterLabel
    Public Property FilterPanelCollapsedFilterLabel As Label Implements IFields.FilterPanelCollapsedFilterLabel
    Public Property FilterPanelCollapseButton As Button Implements IFields.FilterPanelCollapseButton
    Public Property FilterPanelExpandButton As Button Implements IFields.FilterPanelExpandButton
    Public Property Filter_ValidationLabel As Label Implements IFields.Filter_ValidationLabel

#End Region

#Region "Main Fields"

    Public Property AppScreenID As Integer? = 2378

    ' ---- TABS ---- 

    Public Property Tabs As TabStrip

    ''' <summary>
    ''' MainTab and ReportTab are both placed in Tabs, so replacing either property after
    ''' construction does not change the tab strip's list.
    ''' </summary>
    Public Property MainTab As Tab
    Public Property ReportTab As Tab

    ' ---- BUTTON BAR ---- 

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    ''' <summary>
    ''' The constructor leaves this unset, so it is Nothing until assigned.
    ''' </summary>
    Public Property Report_TabReport As Global.ZALRONOR.Common.Reports.ReturnToStockItem.PDF.Report

    ''' <summary>
    ''' These four buttons are created in the constructor but are not part of IFields, so they are
    ''' reached through this class directly.
    ''' </summary>
    Public Property ConfirmStockReturnButton As Button
    Public Property DiscardStockReturnButton As Button
    Public Property ViewStock_MovementButton As Button
    Public Property ViewJobProductButton As Button

    ' ---- MAIN TAB CONTROLS ----

    'filters
    Public Property ProductTypeIDFilterComboBox As ComboBox
    Public Property ProductTypeIDFilterComboBox_Label As Label
    Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
    Public Property DBSearchTextFilterTextBox_Label As Label

    'temp variables
    Public Property ClientID As Integer? = Nothing
    ''' <summary>
    ''' Like ClientID above, these context values start as Nothing and the constructor never sets
    ''' them. Code reading them must handle the unset case, including IsUnconfirmed, which is a
    ''' nullable Boolean rather than False.
    ''' </summary>
    Public Property IsUnconfirmed As Boolean? = Nothing
    Public Property JobID As Integer? = Nothing
    Public Property ProductionListFullName As String = Nothing
    Public Property ProductionListID As Integer? = Nothing
    Public Property ProductionListNo As Integer? = Nothing

    'grids
    Public Property ProductionListItem_ReturnToStockGrid As Grid

#End Region

  End Class

End Namespace
