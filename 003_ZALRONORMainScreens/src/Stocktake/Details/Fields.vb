' Builds every control a stocktake details screen needs, all inside the constructor: header
' labels, a collapsible filter panel, four tabs, menu buttons, filter inputs and two grids with
' their column definitions. Column definitions live in Shared properties of two Friend structures.
' Each grid is handed its structure's type through GetType, so all of a grid's columns must be
' assigned before that grid is constructed. The tab strip is assembled last from the four tabs
' already created. The mapping properties and the two report properties are left unset here.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI
Imports ZALRONOR.Common.Reports
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common

Namespace Stocktake.Details
''' <summary>
''' Holds the controls through public auto-properties, some exposed via IFields, so screen code can
''' reach them by name after construction.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Set once in the constructor and read only at its final step, where the tab strip is given it
    ''' for its key handlers.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "Headers"
    ''' <summary>
    ''' The title gets a fixed caption, the subtitle gets no caption at construction, and the
    ''' user-info label is filled from the signed-in user.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
#End Region

#Region "Filter Panel"

    ''' <summary>
    ''' Collapse and expand come as a pair of buttons (&lt;&lt; and &gt;&gt;), matched by a
    ''' horizontal and a vertical filter caption for the two panel states.
    ''' </summary>
    Public Property FilterPanelClearButton As Button Implements IFields.FilterPanelClearButton
    Public Property FilterPanelFilterButton As Button Implements IFields.FilterPanelFilterButton
    Public Property FilterPanelExpandedFilterLabel As Label Implements IFields.FilterPanelExpandedFilterLabel
    Public Property FilterPanelCollapsedFilterLabel As Label Implements IFields.FilterPanelCollapsedFilterLabel
    Public Property FilterPanelCollapseButton As Button Implements IFields.FilterPanelCollapseButton
    Public Property FilterPanelExpandButton As Button Implements IFields.FilterPanelExpandButton
    Public Property Filter_ValidationLabel As Label Implements IFields.Filter_ValidationLabel

#End Region

    ''' <summary>
    ''' The initializer runs before the constructor body, so the value is already in place during
    ''' New. Being a settable nullable, a caller can still replace or clear it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 2279 Implements IFields.AppScreenID

#Region "Tab Strip"
    ''' <summary>
    ''' Built at the end of the constructor from the four Tab properties below, in the order
    ''' MainTab, totals, item report, totals report.
    ''' </summary>
    Public Property Tabs As TabStrip Implements IFields.Tabs
    Public Property MainTab As Tab
    Public Property StocktakeItem_TotalsTab As Tab
    Public Property ItemReportTab As Tab
    Public Property TotalsReportTab As Tab
#End Region

#Region "MainTab"
    ''' <summary>
    ''' Only Save is marked as a data action and tied to the "Stocktakes" security group. Cancel has
    ''' neither setting.
    ''' </summary>
    Public Property MainCancelButton As Button
    Public Property MainSaveButton As Button
#End Region

#Region "ItemReportTab"
    ''' <summary>
    ''' Not assigned by this class, so it stays Nothing after construction until other code sets it.
    ''' </summary>
    Public Property ItemReport_TabReport As ZALRONOR.Common.Reports.StockTakeItems.Excel.Report
#End Region

#Region "TotalsReportTab"
    ''' <summary>
    ''' Like the item report above, it is not created here and remains Nothing after New.
    ''' </summary>
    Public Property TotalsReport_TabReport As ZALRONOR.Common.Reports.StockTakeTotal.Excel.Report
#End Region

#Region "Menu"
    ''' <summary>
    ''' Confirm and Discard are data actions under "Stocktakes". The stock history button is not a
    ''' data action and belongs to the separate "Stock" group.
    ''' </summary>
    Public Property ConfirmStocktakeButton As Button
    Public Property DiscardStocktakeButton As Button
    Public Property ViewStock_MovementButton As Button
#End Region

#Region "Filters"
    ''' <summary>
    ''' Each filter input has a paired caption label. All inputs are flagged IsFilter with height
    ''' 23, and inputs and labels alike get Write as their design permission.
    ''' </summary>
    Public Property StockLocationIDFilterComboBox As ComboBox
    Public Property StockLocationIDFilterComboBox_Label As Label
    Public Property ProductTypeIDFilterComboBox As ComboBox
    Public Property ProductTypeIDFilterComboBox_Label As Label
    Public Property ProductIDFilterComboBox As ComboBox
    Public Property ProductIDFilterComboBox_Label As Label
    Public Property CountByUIDFilterComboBox As ComboBox
    Public Property CountByUIDFilterComboBox_Label As Label
    Public Property IsNotEmptyLocationFilterCheckBox As CheckBox
    Public Property IsNotEmptyLocationFilterCheckBox_Label As Label
    Public Property IsNotAsPlannedFilterCheckBox As CheckBox
    Public Property IsNotAsPlannedFilterCheckBox_Label As Label
#End Region

#Region "Properties for Mapping"

    ''' <summary>
    ''' All start as Nothing and nothing in this class assigns them, so readers must handle the
    ''' unset case.
    ''' </summary>
    Public Property IsUnconfirmed As Boolean? = Nothing
    Public Property LocationID As Integer? = Nothing
    Public Property StocktakeID As Integer? = Nothing
    Public Property StocktakeNo As Integer? = Nothing
    Public Property StockTakeSubTitle As String = Nothing

#End Region

#Region "Grids"

    ''' <summary>
    ''' Keyed on STOCKTAKEITEMID, so each row is identified by its own item id.
    ''' </summary>
    Public Property StocktakeItemGrid As Grid

    ''' <summary>
    ''' Shared properties belong to the type, not to a Fields instance. Constructing another Fields
    ''' therefore replaces these column objects for every instance.
    ''' </summary>
    Friend Structure StocktakeItemGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property CountByUID As GridColumn
        Public Shared Property IsNotAsPlanned As GridColumn
        Public Shared Property IsNotEmptyLocation As GridColumn
        Public Shared Property StocktakeID As GridColumn
        Public Shared Property StocktakeItemID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property StockLocationID As GridColumn
        Public Shared Property ProductTypeID As GridColumn
        Public Shared Property ProductID As GridColumn
        Public Shared Property ProductOptionID As GridColumn
        Public Shared Property ActualItemQty As GridColumn
        Public Shared Property ExpectedItemQty As GridColumn
        Public Shared Property ItemQtyDifference As GridColumn
        Public Shared Property CountByUserDisplayName As GridColumn
        Public Shared Property CountDateTime As GridColumn
    End Structure


#End Region

#Region "Secondary Grids"

    ''' <summary>
    ''' Its columns show names and totals instead of editable ids, and every column except the
    ''' button is read-only or hidden.
    ''' </summary>
    Public Property StocktakeItem_TotalsGrid As Grid

    ''' <summary>
    ''' Same Shared-per-type behaviour as the item grid's columns: a later constructor call
    ''' overwrites them.
    ''' </summary>
    Friend Structure StocktakeItem_TotalsGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property IsNotAsPlanned As GridColumn
        Public Shared Property IsNotEmptyLocation As GridColumn
        Public Shared Property ProductID As GridColumn
        Public Shared Property ProductTypeID As GridColumn
        Public Shared Property StocktakeID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property ProductName As GridColumn
        Public Shared Property ProductOptionName As GridColumn
        Public Shared Property ActualItemQty As GridColumn
        Public Shared Property ExpectedItemQty As GridColumn
        Public Shared Property ItemQtyDifference As GridColumn
        Public Shared Property ItemCostPrice As GridColumn
        Public Shared Property LineCostPrice As GridColumn
        Public Shared Property CostPriceDifference As GridColumn
        Public Shared Property ViewItemsButton As GridColumn
    End Structure

#End Region

    ''' <summary>
    ''' Order matters: controls first, then each grid's columns before that grid, then the tabs
    ''' before the TabStrip that lists them.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' Title and subtitle share the white-on-panel style, with the subtitle in yellow at a
        ' smaller size. The subtitle text is left for other code to supply.
        HeaderPanelTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(14, bold:=False),
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Stocktake Items"}
        HeaderPanelSubTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(12, bold:=False),
            .ForeColor = System.Drawing.Color.Yellow}
        ' The caption joins display name and role with " - ", e.g. "<name> - <role>". AutoSize is
        ' off so the text stays top-right within a fixed area.
        HeaderPanelUserInfoLabel = New Label() With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25),
            .ForeColor = System.Drawing.Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }

        ' Both states say "Filters". The collapsed label is rotated vertical so it fits the narrow
        ' strip of the collapsed panel.
        FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, bold:=False), .ForeColor = System.Drawing.Color.White}
        FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, bold:=False), .ForeColor = System.Drawing.Color.White, .TextOrientation = Global.System.Windows.Forms.Orientation.Vertical}
        FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
        ' Captions mark access keys with & in the Windows style. The letters used across this
        ' screen (F, L, C, S, I, A, O) are distinct and should stay so when captions change.
        FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
        ' Starts with no text. Validation messages are expected to be written into it later.
        Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Global.System.Drawing.Color.FromArgb(255, 247, 91)}
        ' The panel's static labels receive Write as their design permission, matching the filter
        ' inputs and labels below.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Write
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Write
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Write

        ' Every tab is placed under the "Stocktakes" security group. The Name values are what the
        ' TabStrip's "Main" argument refers to.
        MainTab = New Tab() With {.Name = "Main", .Caption = "Stocktake Items"}
        MainTab.ControlPermissions.SecurityGroup = "Stocktakes"
        ' Both main-tab buttons are left out of the default tab order, so keyboard tabbing moves
        ' through grid and filters, not these buttons.
        MainCancelButton = New Button() With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Stocktakes"
        StocktakeItem_TotalsTab = New Tab() With {.Name = "StocktakeItem_Totals", .Caption = "Stocktake Totals"}
        StocktakeItem_TotalsTab.ControlPermissions.SecurityGroup = "Stocktakes"
        ItemReportTab = New Tab() With {.Name = "ItemReport", .Caption = "Stocktake Items Report"}
        ItemReportTab.ControlPermissions.SecurityGroup = "Stocktakes"
        TotalsReportTab = New Tab() With {.Name = "TotalsReport", .Caption = "Stocktake Totals Report"}
        TotalsReportTab.ControlPermissions.SecurityGroup = "Stocktakes"

        ' Name values are set explicitly here, unlike Cancel and Save, giving each menu action a
        ' stable identifier.
        ConfirmStocktakeButton = New Button() With {.Caption = "Conf&irm Stocktake", .Name = "ConfirmStocktake", .Height = 29, .IsDataAction = True}
        ConfirmStocktakeButton.ControlPermissions.SecurityGroup = "Stocktakes"
        DiscardStocktakeButton = New Button() With {.Caption = "Disc&ard Stocktake", .Name = "DiscardStocktake", .Height = 29, .IsDataAction = True}
        DiscardStocktakeButton.ControlPermissions.SecurityGroup = "Stocktakes"
        ' Permission for stock history is checked against "Stock", so a user can hold stocktake
        ' rights without seeing it, or the reverse.
        ViewStock_MovementButton = New Button() With {.Caption = "St&ock History >>", .Name = "ViewStock_Movement", .Height = 29, .IsDataAction = False}
        ViewStock_MovementButton.ControlPermissions.SecurityGroup = "Stock"

        ' Four combo-box filters follow the same pattern: a named input flagged IsFilter, plus a
        ' white caption label, each given Write design permission.
        StockLocationIDFilterComboBox = New ComboBox() With {.Name = "StockLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
        StockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
        StockLocationIDFilterComboBox_Label = New Label() With {.ForeColor = System.Drawing.Color.White, .Caption = "Stock Location:"}
        StockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
        ProductTypeIDFilterComboBox = New ComboBox() With {.Name = "ProductTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
        ProductTypeIDFilterComboBox_Label = New Label() With {.ForeColor = System.Drawing.Color.White, .Caption = "Product Type:"}
        ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
        ProductIDFilterComboBox = New ComboBox() With {.Name = "ProductIDFilterComboBox", .IsFilter = True, .Height = 23}
        ProductIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
        ProductIDFilterComboBox_Label = New Label() With {.ForeColor = System.Drawing.Color.White, .Caption = "Product:"}
        ProductIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
        CountByUIDFilterComboBox = New ComboBox() With {.Name = "CountByUIDFilterComboBox", .IsFilter = True, .Height = 23}
        CountByUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
        CountByUIDFilterComboBox_Label = New Label() With {.ForeColor = System.Drawing.Color.White, .Caption = "Counted By:"}
        CountByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
        ' The two check-box captions sit alongside hidden Boolean columns of matching names
        ' (IsNotEmptyLocation, IsNotAsPlanned) present in both grids.
        IsNotEmptyLocationFilterCheckBox = New CheckBox() With {.Name = "IsNotEmptyLocationFilterCheckBox", .IsFilter = True, .Height = 23}
        IsNotEmptyLocationFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Write
        IsNotEmptyLocationFilterCheckBox_Label = New Label() With {.ForeColor = System.Drawing.Color.White, .Caption = "Hide Empty Locations?:"}
        IsNotEmptyLocationFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
        IsNotAsPlannedFilterCheckBox = New CheckBox() With {.Name = "IsNotAsPlannedFilterCheckBox", .IsFilter = True, .Height = 23}
        IsNotAsPlannedFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Write
        IsNotAsPlannedFilterCheckBox_Label = New Label() With {.ForeColor = System.Drawing.Color.White, .Caption = "Show Differences Only?:"}
        IsNotAsPlannedFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write

        ' Six bookkeeping columns come first, all hidden text columns carrying validity, change,
        ' deletion and error state for each row.
        StocktakeItemGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        StocktakeItemGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        StocktakeItemGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        StocktakeItemGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        ' The error button is the only bookkeeping column given a width (21) and pinned left. Its
        ' header is Nothing.
        StocktakeItemGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition:=PinnedColumnPosition.Left, IsReadOnly:=PermissionType.Hidden)
        StocktakeItemGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        ' Ids and flags needed per row but not shown are declared as hidden columns bound to
        ' StocktakeItem field names.
        StocktakeItemGrid_Columns.CountByUID = New GridColumn(StocktakeItem.Fields.COUNTBYUID, ColumnType.Number, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        StocktakeItemGrid_Columns.IsNotAsPlanned = New GridColumn(StocktakeItem.Fields.ISNOTASPLANNED, ColumnType.Boolean, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        StocktakeItemGrid_Columns.IsNotEmptyLocation = New GridColumn(StocktakeItem.Fields.ISNOTEMPTYLOCATION, ColumnType.Boolean, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        StocktakeItemGrid_Columns.StocktakeID = New GridColumn(StocktakeItem.Fields.STOCKTAKEID, ColumnType.Number, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        StocktakeItemGrid_Columns.StocktakeItemID = New GridColumn(StocktakeItem.Fields.STOCKTAKEITEMID, ColumnType.Number, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        StocktakeItemGrid_Columns.TrafficLightID = New GridColumn(StocktakeItem.Fields.TRAFFICLIGHTID, ColumnType.Number, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        ' Editable, required drop-downs store the id from each lookup's value member and show its
        ' name member, all under "Stocktakes".
        StocktakeItemGrid_Columns.StockLocationID = New GridColumn(StocktakeItem.Fields.STOCKLOCATIONID, ColumnType.Dropdown, "Stock Location", PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Write, IsRequired:=True, SecurityGroup:="Stocktakes", DropDownDisplayMember:=ZALRONOR.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME, DropDownValueMember:=ZALRONOR.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID)
        StocktakeItemGrid_Columns.ProductTypeID = New GridColumn(StocktakeItem.Fields.PRODUCTTYPEID, ColumnType.Dropdown, "Product Type", PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Write, IsRequired:=True, SecurityGroup:="Stocktakes", DropDownDisplayMember:=ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPENAME, DropDownValueMember:=ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPEID)
        ' Unlike the other drop-downs, Product draws from Product_SimpleList and also sets
        ' EmptyValue to Nothing and IsBrowsable to True.
        StocktakeItemGrid_Columns.ProductID = New GridColumn(StocktakeItem.Fields.PRODUCTID, ColumnType.Dropdown, "Product", PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Write, IsRequired:=True, SecurityGroup:="Stocktakes", DropDownDisplayMember:=Product_SimpleList.Fields.PRODUCTNAME, DropDownValueMember:=Product_SimpleList.Fields.PRODUCTID, EmptyValue:=Nothing, IsBrowsable:=True)
        StocktakeItemGrid_Columns.ProductOptionID = New GridColumn(StocktakeItem.Fields.PRODUCTOPTIONID, ColumnType.Dropdown, "Product Option", PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Write, IsRequired:=True, SecurityGroup:="Stocktakes", DropDownDisplayMember:=ZALRONOR.Common.DAL.Silos.ProductOption.Fields.PRODUCTOPTIONNAME, DropDownValueMember:=ZALRONOR.Common.DAL.Silos.ProductOption.Fields.PRODUCTOPTIONID)
        ' The only editable numeric column, accepting 0 up to 100000000000. The mask allows three
        ' decimals. With the .NET "g3" format, 12.345 displays as 12.3 and 1234 as 1.23E+03.
        StocktakeItemGrid_Columns.ActualItemQty = New GridColumn(StocktakeItem.Fields.ACTUALITEMQTY, ColumnType.Number, "Actual" & vbCrLf & "Item Qty", 90, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Write, SecurityGroup:="Stocktakes", MinimumValue:=0, MaximumValue:=100000000000.0, Alignment:=ContentAlignment.MiddleRight, NumericMask:="#####,###,###,###,##0.###", DisplayFormat:="g3")
        ' Expected and Difference share Actual's mask and format but are read-only, so users
        ' change only the counted quantity.
        StocktakeItemGrid_Columns.ExpectedItemQty = New GridColumn(StocktakeItem.Fields.EXPECTEDITEMQTY, ColumnType.Number, "Expected" & vbCrLf & "Items", 90, IsReadOnly:=PermissionType.ReadOnly, PinnedColumnPosition:=PinnedColumnPosition.None, SecurityGroup:="Stocktakes", Alignment:=ContentAlignment.MiddleRight, NumericMask:="#####,###,###,###,##0.###", DisplayFormat:="g3")
        StocktakeItemGrid_Columns.ItemQtyDifference = New GridColumn(StocktakeItem.Fields.ITEMQTYDIFFERENCE, ColumnType.Number, "Difference" & vbCrLf & "(Items)", 90, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.ReadOnly, SecurityGroup:="Stocktakes", Alignment:=ContentAlignment.MiddleRight, NumericMask:="#####,###,###,###,##0.###", DisplayFormat:="g3")
        ' Built with positional arguments: header "Count By", width Nothing, no pinning,
        ' read-only, four False flags, then 30.
        StocktakeItemGrid_Columns.CountByUserDisplayName = New GridColumn(StocktakeItem.Fields.COUNTBYUSERDISPLAYNAME, ColumnType.Text, "Count By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, SecurityGroup:="Stocktakes")
        ' Stored as text and formatted as two-digit day, short month name, four-digit year and
        ' 24-hour hours and minutes.
        StocktakeItemGrid_Columns.CountDateTime = New GridColumn(StocktakeItem.Fields.COUNTDATETIME, ColumnType.Text, "Count Time", 140, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.ReadOnly, Alignment:=ContentAlignment.MiddleCenter, SecurityGroup:="Stocktakes", DisplayFormat:="dd MMM yyyy HH:mm", NumericMask:="dd MMM yyyy HH:mm")

        ' Receives the column structure's type, so the column assignments above must precede this
        ' line. tabOnEnter True lets Enter move on during count entry.
        StocktakeItemGrid = New Grid("StocktakeItemGrid", GetType(StocktakeItemGrid_Columns), StocktakeItem.Fields.STOCKTAKEITEMID, PermissionType.Write, False, False, integration:=True,
                                     addCaption:=Nothing, editCaption:=Nothing,
                                     tabOnEnter:=True, addPermissionCaption:=Nothing, SecurityGroup:="Stocktakes")

        ' The totals grid repeats the same six hidden bookkeeping columns, with the error button
        ' again pinned left at width 21.
        StocktakeItem_TotalsGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        StocktakeItem_TotalsGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        StocktakeItem_TotalsGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        StocktakeItem_TotalsGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        StocktakeItem_TotalsGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition:=PinnedColumnPosition.Left, IsReadOnly:=PermissionType.Hidden)
        StocktakeItem_TotalsGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        StocktakeItem_TotalsGrid_Columns.IsNotAsPlanned = New GridColumn(StocktakeItem_Totals.Fields.ISNOTASPLANNED, ColumnType.Boolean, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        StocktakeItem_TotalsGrid_Columns.IsNotEmptyLocation = New GridColumn(StocktakeItem_Totals.Fields.ISNOTEMPTYLOCATION, ColumnType.Boolean, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        ' Product and type ids are hidden numbers here, unlike the editable drop-downs in the item
        ' grid. Names are shown through the text columns below.
        StocktakeItem_TotalsGrid_Columns.ProductID = New GridColumn(StocktakeItem_Totals.Fields.PRODUCTID, ColumnType.Number, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        StocktakeItem_TotalsGrid_Columns.ProductTypeID = New GridColumn(StocktakeItem_Totals.Fields.PRODUCTTYPEID, ColumnType.Number, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        StocktakeItem_TotalsGrid_Columns.StocktakeID = New GridColumn(StocktakeItem_Totals.Fields.STOCKTAKEID, ColumnType.Number, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        StocktakeItem_TotalsGrid_Columns.TrafficLightID = New GridColumn(StocktakeItem_Totals.Fields.TRAFFICLIGHTID, ColumnType.Number, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.Hidden)
        ' Read-only text, again using the positional form with a trailing value: 50 for product,
        ' 100 for option.
        StocktakeItem_TotalsGrid_Columns.ProductName = New GridColumn(StocktakeItem_Totals.Fields.PRODUCTNAME, ColumnType.Text, "Product", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, SecurityGroup:="Stocktakes")
        StocktakeItem_TotalsGrid_Columns.ProductOptionName = New GridColumn(StocktakeItem_Totals.Fields.PRODUCTOPTIONNAME, ColumnType.Text, "Product Option", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, SecurityGroup:="Stocktakes")
        StocktakeItem_TotalsGrid_Columns.ActualItemQty = New GridColumn(StocktakeItem_Totals.Fields.ACTUALITEMQTY, ColumnType.Number, "Total" & vbCrLf & "Actual Qty", 90, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.ReadOnly, SecurityGroup:="Stocktakes", Alignment:=ContentAlignment.MiddleRight, NumericMask:="#####,###,###,###,##0.###", DisplayFormat:="g3")
        StocktakeItem_TotalsGrid_Columns.ExpectedItemQty = New GridColumn(StocktakeItem_Totals.Fields.EXPECTEDITEMQTY, ColumnType.Number, "Total" & vbCrLf & "Expected Qty", 90, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.ReadOnly, SecurityGroup:="Stocktakes", Alignment:=ContentAlignment.MiddleRight, NumericMask:="#####,###,###,###,##0.###", DisplayFormat:="g3")
        StocktakeItem_TotalsGrid_Columns.ItemQtyDifference = New GridColumn(StocktakeItem_Totals.Fields.ITEMQTYDIFFERENCE, ColumnType.Number, "Total" & vbCrLf & "Difference Qty", 90, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.ReadOnly, SecurityGroup:="Stocktakes", Alignment:=ContentAlignment.MiddleRight, NumericMask:="#####,###,###,###,##0.###", DisplayFormat:="g3")
        ' Uses the "c2" currency format with two decimals. Item value carries no summary, while
        ' the two columns after it are summed.
        StocktakeItem_TotalsGrid_Columns.ItemCostPrice = New GridColumn(StocktakeItem_Totals.Fields.ITEMCOSTPRICE, ColumnType.Number, "Item" & vbCrLf & "Value", 90, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.ReadOnly, SecurityGroup:="Stocktakes", Alignment:=ContentAlignment.MiddleRight, NumericMask:="c2", DisplayFormat:="c2")
        ' A Sum summary totals this column, e.g. lines of 10.00 and 2.50 show 12.50 in the
        ' summary, in c2 format.
        StocktakeItem_TotalsGrid_Columns.LineCostPrice = New GridColumn(StocktakeItem_Totals.Fields.LINECOSTPRICE, ColumnType.Number, "Total" & vbCrLf & "Value", 90, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.ReadOnly, SecurityGroup:="Stocktakes", Alignment:=ContentAlignment.MiddleRight, SummaryType:=ColumnSummaryType.Sum, SummaryFormat:="c2", NumericMask:="c2", DisplayFormat:="c2")
        StocktakeItem_TotalsGrid_Columns.CostPriceDifference = New GridColumn(StocktakeItem_Totals.Fields.COSTPRICEDIFFERENCE, ColumnType.Number, "Total" & vbCrLf & "Difference", 90, PinnedColumnPosition:=PinnedColumnPosition.None, IsReadOnly:=PermissionType.ReadOnly, SecurityGroup:="Stocktakes", Alignment:=ContentAlignment.MiddleRight, SummaryType:=ColumnSummaryType.Sum, SummaryFormat:="c2", NumericMask:="c2", DisplayFormat:="c2")
        ' A button column, not a data field: it has a synthetic name, is pinned right at width 67,
        ' and is Write so it stays clickable while data columns are read-only.
        StocktakeItem_TotalsGrid_Columns.ViewItemsButton = New GridColumn("STOCKTAKEITEM_TOTALSGRID_VIEWITEMSBUTTON", ColumnType.Button, "Items >>", 67, PinnedColumnPosition:=PinnedColumnPosition.Right, IsButton:=True, IsReadOnly:=PermissionType.Write, SecurityGroup:="Stocktakes")

        ' Keyed on STOCKTAKEID, not a per-row id. tabOnEnter is False here, matching a grid whose
        ' data columns are all read-only.
        StocktakeItem_TotalsGrid = New Grid("StocktakeItem_TotalsGrid", GetType(StocktakeItem_TotalsGrid_Columns), StocktakeItem_Totals.Fields.STOCKTAKEID, PermissionType.Write, False, False, integration:=True,
                                            addCaption:=Nothing, editCaption:=Nothing,
                                            tabOnEnter:=False, addPermissionCaption:=Nothing, SecurityGroup:="Stocktakes")

        ' Needs all four tabs already built. "Main" matches MainTab's Name, and the list order
        ' fixes the strip order.
        Tabs = New TabStrip(New List(Of Tab)({MainTab, StocktakeItem_TotalsTab, ItemReportTab, TotalsReportTab}), "Main")
        ' The only use of the stored configuration, wiring the tab strip's custom key handling.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

End Class
End Namespace
