' Builds, in one constructor pass, the control definitions for a stock-requirements list screen:
' header labels, a collapsible filter panel with its buttons, five combo-box and two check-box
' filters, a grid tab and a report tab, an Add Purchase Order action, and a two-level grid. The
' grid's columns are shared properties on the nested Grid_Columns structure, with a Child
' structure for the second level. Parent columns take Movement_CurrentStockReq field names and
' child columns take JobProduct_StockRequiredList field names. The constructor's order matters:
' all column objects are assigned before the Grid is created from the Grid_Columns type, and both
' tabs exist before the TabStrip wraps them and receives the stored configuration. Because the
' column properties are Shared, each construction overwrites them for all instances of the class.
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports ZALRONOR.Common.DAL.SilosExtensions
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Reports
Imports RalnoRo.WinForms.Layout.Tabs
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms.Settings

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace StockRequired.List
''' <summary>
''' Holds the screen's controls and column definitions as properties exposed through IFields. The
''' class does no data access or layout of its own; it only creates and configures objects in its
''' constructor.
''' </summary>
Public Class Fields
    Implements IFields
    ''' <summary>
    ''' Set once from the constructor argument and read only at the very end of the constructor,
    ''' where it is handed to the tab strip's key handlers. Being ReadOnly, it cannot be replaced
    ''' after construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region " Page Header Fields "
    'These fields relate to the header on every page (User, Version etc)
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    ''' <summary>
    ''' The subtitle label gets a 12-point font and yellow text here but no caption, so its Caption
    ''' stays unset until something outside this class assigns it.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
#End Region

#Region " Page Filter Fields "
    'These fields relate to the filter page section
    Public Property FilterPanelClearButton As Button Implements IFields.FilterPanelClearButton
    Public Property FilterPanelFilterButton As Button Implements IFields.FilterPanelFilterButton
    Public Property FilterPanelExpandedFilterLabel As Label Implements IFields.FilterPanelExpandedFilterLabel
    Public Property FilterPanelCollapsedFilterLabel As Label Implements IFields.FilterPanelCollapsedFilterLabel
    Public Property FilterPanelCollapseButton As Button Implements IFields.FilterPanelCollapseButton
    Public Property FilterPanelExpandButton As Button Implements IFields.FilterPanelExpandButton
    Public Property Filter_ValidationLabel As Label Implements IFields.Filter_ValidationLabel
    ''' <summary>
    ''' Initialised inline rather than in the constructor, so it holds this value before the
    ''' constructor body runs. Nothing in this class changes it afterwards.
    ''' </summary>
    Public Property AppScreenID As Integer? = 2343 Implements IFields.AppScreenID
#End Region

#Region " Tabstrip Fields "
    ''' <summary>
    ''' Assigned last in the constructor from GridTab and ReportTab, so it is Nothing until
    ''' construction finishes and relies on both tabs already existing.
    ''' </summary>
    Public Property Tabs As TabStrip Implements IFields.Tabs

    'Config for each tab in the tabstrip
    Public Property GridTab As Tab
    Public Property ReportTab As Tab
    ''' <summary>
    ''' The constructor never assigns this report, so it is Nothing after construction until it is
    ''' set from outside the class.
    ''' </summary>
    Public Property Report_TabReport As Common.Reports.StockTarget.Excel.Report
#End Region

#Region " Custom Button Fields "
    ''' <summary>
    ''' In the constructor this is the only button marked as a data action. It is also the only
    ''' button given the "Purchasing" security group.
    ''' </summary>
    Public Property AddPurchaseOrderButton As Button
#End Region

#Region " Filter Fields "
    ''' <summary>
    ''' Each filter is a control plus a separate caption label. The five combo boxes are named after
    ''' the hidden ID columns of the parent grid (ProductTypeID, ProductID, SupplierID, ClientID,
    ''' JobID). The two check boxes are named after IsConsumable and IsPurchaseReq.
    ''' </summary>
    Public Property ProductTypeIDFilterComboBox As ComboBox
    Public Property ProductTypeIDFilterComboBox_Label As Label
    Public Property ProductIDFilterComboBox As ComboBox
    Public Property ProductIDFilterComboBox_Label As Label
    Public Property SupplierIDFilterComboBox As ComboBox
    Public Property SupplierIDFilterComboBox_Label As Label
    Public Property ClientIDFilterComboBox As ComboBox
    Public Property ClientIDFilterComboBox_Label As Label
    Public Property JobIDFilterComboBox As ComboBox
    Public Property JobIDFilterComboBox_Label As Label
    ''' <summary>
    ''' The two check-box filters are paired with their own labels just as the combo boxes are.
    ''' Their captions end in "?:" rather than the plain ":" used by the combo-box labels.
    ''' </summary>
    Public Property IsConsumableFilterCheckBox As CheckBox
    Public Property IsConsumableFilterCheckBox_Label As Label
    Public Property IsPurchaseReqFilterCheckBox As CheckBox
    Public Property IsPurchaseReqFilterCheckBox_Label As Label
#End Region

#Region " Grid Fields "
    ''' <summary>
    ''' Built in the constructor only after every Grid_Columns property has been assigned; the note
    ''' at the Grid call explains why that order matters.
    ''' </summary>
    Public Property Grid As Grid

    ''' <summary>
    ''' Holds only Shared properties, so no instance of the structure is ever needed; the type
    ''' itself is what the Grid constructor receives. Friend keeps the columns visible inside the
    ''' assembly but not outside it. Because the values belong to the type rather than to a Fields
    ''' object, a second Fields construction replaces them for every existing instance too.
    ''' </summary>
    Friend Structure Grid_Columns
        'Column not used to display data, but is used for data verification checks etc.
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        ''' <summary>
        ''' Like the COLUMN_* entries above, the ID and flag columns from here down are created with
        ''' PermissionType.Hide. Unlike them, their names come from data field constants rather than
        ''' literal strings, so they always match the data source's field names.
        ''' </summary>
        Public Shared Property ClientID As GridColumn                       'From Movement_CurrentStockReq
        Public Shared Property IsPurchaseReq As GridColumn
        Public Shared Property JobID As GridColumn
        Public Shared Property ProductID As GridColumn
        Public Shared Property ProductTypeID As GridColumn
        Public Shared Property RowNo As GridColumn
        Public Shared Property SupplierID As GridColumn
        ''' <summary>
        ''' The parent has hidden IsPurchaseReq but no hidden IsConsumable. IsConsumable is declared
        ''' below as a visible column; the Child level reverses this.
        ''' </summary>
        Public Shared Property TrafficLightID As GridColumn

        'Columns we want to display in the grid
        Public Shared Property ProductTypeName As GridColumn
        Public Shared Property ProductName As GridColumn
        ''' <summary>
        ''' A separator column, not a data column. In the constructor it is pinned to the left
        ''' together with ProductTypeName and ProductName, the only other left-pinned visible
        ''' columns.
        ''' </summary>
        Public Shared Property PostSeparator40986 As GridColumn
        Public Shared Property ProductOptionName As GridColumn
        ''' <summary>
        ''' Its constructor caption reads "Supplier Code" although the property and the field
        ''' constant are ProductCode. Search by property name, not caption, when tracing it.
        ''' </summary>
        Public Shared Property ProductCode As GridColumn
        Public Shared Property IsConsumable As GridColumn
        Public Shared Property TargetQty As GridColumn
        Public Shared Property BOMQty As GridColumn
        Public Shared Property StockQty As GridColumn
        Public Shared Property UnAllocatedAvailableQty As GridColumn
        Public Shared Property PurchaseQty As GridColumn
        ''' <summary>
        ''' Captioned "Required Purchase Qty", while the neighbouring PurchaseQty is captioned
        ''' "Pending Purchase Qty". Only the captions separate these two on screen.
        ''' </summary>
        Public Shared Property ReqItemQty As GridColumn
        Public Shared Property UsedQty As GridColumn
        Public Shared Property PendingQty As GridColumn
        Public Shared Property ProjectedStockQty As GridColumn
        Public Shared Property SupplierName As GridColumn
        Public Shared Property BatchSize As GridColumn
        Public Shared Property BatchPrice As GridColumn
        Public Shared Property ReqBatchQty As GridColumn
        ''' <summary>
        ''' The only column with a summary: ColumnSummaryType.Sum with the "c2" format. For example,
        ''' row values 10.5 and 4.25 give a total of 14.75, shown as currency with two decimals.
        ''' </summary>
        Public Shared Property LinePrice As GridColumn

        'Open-Up Row Actions
        Public Shared Property GridDropdownButton As GridColumn

        ''' <summary>
        ''' Columns for the grid's second level, named from JobProduct_StockRequiredList fields.
        ''' ClientID, JobID, ProductID, BOMQty, PurchaseQty, UsedQty, PendingQty and others repeat
        ''' parent property names. Inside Grid_Columns an unqualified name reaches the parent's
        ''' column, so these must be written as Grid_Columns.Child.X.
        ''' </summary>
        Public Structure Child                                             'JobProduct_StockRequiredList
            'Column not used to display data, but is used for data verification checks etc.
            Public Shared Property ClientID As GridColumn
            Public Shared Property IsConsumable As GridColumn
            Public Shared Property JobID As GridColumn
            Public Shared Property ProductID As GridColumn
            Public Shared Property ProductTypeID As GridColumn
            Public Shared Property RowNo As GridColumn
            Public Shared Property SupplierID As GridColumn
            Public Shared Property TrafficLightID As GridColumn

            'Columns we want to display in the grid
            Public Shared Property ClientName As GridColumn
            Public Shared Property JobNo As GridColumn
            Public Shared Property StartDate As GridColumn
            Public Shared Property BOMQty As GridColumn
            Public Shared Property AvailableQty As GridColumn
            Public Shared Property PurchaseQty As GridColumn
            Public Shared Property RequiredQty As GridColumn
            Public Shared Property UsedQty As GridColumn
            Public Shared Property PendingQty As GridColumn

            'Open-Up Row Actions
            Public Shared Property ViewJobProductButton As GridColumn

        End Structure

    End Structure

#End Region

    ''' <summary>
    ''' Runs in a fixed order: header and filter-panel controls, then tabs and the action button,
    ''' then filter inputs, then hidden and visible grid columns, then row-action columns, then the
    ''' Grid, and last the TabStrip. Only the last two steps depend on earlier ones.
    ''' </summary>
    Public Sub New(ByVal Configuration As Configuration)
        ' Stored first, but used only on the constructor's final line, after the TabStrip exists.
        Me._cfg = Configuration

        ' The title caption is fixed here. The first Boolean passed to StyleHelper.GetFont is
        ' False for each header and heading label and True only for the validation label below.
        Me.HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Stock Requirements"}
        Me.HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' Joins the current user's DisplayName and UserRole with " - "; a name X and role Y give
        ' "X - Y". The value is read once at construction, so the label keeps showing the user who
        ' was current then.
        Me.HeaderPanelUserInfoLabel = New Label With {.Caption = (WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole), .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        ' Two labels carry the same "Filters" caption: one for the expanded panel and one with
        ' vertical text for the collapsed strip. Changing the heading means editing both captions.
        Me.FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
        Me.FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}

        ' Every button in this class, including these, uses a height of 29; the filter inputs use
        ' 23.
        Me.FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
        Me.FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
        ' The ampersands sit on different letters (F in Filter, l in Clear, A in Add Purchase
        ' Order), so no two buttons here share a marked letter.
        Me.FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
        Me.FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
        ' Starts with an empty caption and a bold 8-point font in a custom ARGB colour instead of
        ' the named colours used elsewhere.
        Me.Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' These three labels, and each filter input and label below, get a ReadOnly
        ' DesignPermissionType. The tabs and the Add Purchase Order button get a SecurityGroup
        ' instead, and the header labels and panel buttons get neither.
        Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

        ' The same "Grid" string used for this Name is passed as the TabStrip's second argument at
        ' the end of the constructor.
        Me.GridTab = New Tab() With {.Name = "Grid", .Caption = "Stock Requirements"}
        ' The "Purchasing" group string is typed as a separate literal on the tabs, the action
        ' button, the Grid and most data columns; there is no shared constant, so renaming the
        ' group means editing each literal.
        Me.GridTab.ControlPermissions.SecurityGroup = "Purchasing"
        Me.ReportTab = New Tab() With {.Name = "Report", .Caption = "Report"}
        Me.ReportTab.ControlPermissions.SecurityGroup = "Purchasing"
        Me.AddPurchaseOrderButton = New Button With {.Caption = "&Add Purchase Order", .Name = "AddPurchaseOrder", .Height = 29, .IsDataAction = True}
        Me.AddPurchaseOrderButton.ControlPermissions.SecurityGroup = "Purchasing"
        ' Each filter control's Name repeats its property name, and IsFilter is True. All seven
        ' filter inputs follow this pattern, each with a ReadOnly design permission and a white
        ' caption label.
        Me.ProductTypeIDFilterComboBox = New ComboBox With {.Name = "ProductTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.ProductTypeIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Product Type:"}
        Me.ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.ProductIDFilterComboBox = New ComboBox With {.Name = "ProductIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.ProductIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.ProductIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Product:"}
        Me.ProductIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.SupplierIDFilterComboBox = New ComboBox With {.Name = "SupplierIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.SupplierIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.SupplierIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Supplier:"}
        Me.SupplierIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.ClientIDFilterComboBox = New ComboBox With {.Name = "ClientIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.ClientIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Client:"}
        Me.ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.JobIDFilterComboBox = New ComboBox With {.Name = "JobIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.JobIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.JobIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Job No:"}
        Me.JobIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        ' Check boxes use the same settings as the combo boxes (Name, IsFilter, height 23,
        ' ReadOnly design permission), so the only difference between the two filter kinds is the
        ' control type.
        Me.IsConsumableFilterCheckBox = New CheckBox With {.Name = "IsConsumableFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.IsConsumableFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.IsConsumableFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Consumables Only?:"}
        Me.IsConsumableFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.IsPurchaseReqFilterCheckBox = New CheckBox With {.Name = "IsPurchaseReqFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.IsPurchaseReqFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.IsPurchaseReqFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Purchase Required?:"}
        Me.IsPurchaseReqFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

        'Columns not used to display data
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Differs from the other COLUMN_* entries only in two arguments: it passes 21 as the
        ' fourth argument where they pass Nothing, and PinnedColumnPosition.Left where they pass
        ' None.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' From here the hidden columns are named by Movement_CurrentStockReq.Fields constants. All
        ' are Numeric except IsPurchaseReq, which is a CheckBox column.
        Grid_Columns.ClientID = New GridColumn(Movement_CurrentStockReq.Fields.CLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsPurchaseReq = New GridColumn(Movement_CurrentStockReq.Fields.ISPURCHASEREQ, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.JobID = New GridColumn(Movement_CurrentStockReq.Fields.JOBID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductID = New GridColumn(Movement_CurrentStockReq.Fields.PRODUCTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductTypeID = New GridColumn(Movement_CurrentStockReq.Fields.PRODUCTTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.RowNo = New GridColumn(Movement_CurrentStockReq.Fields.ROWNO, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SupplierID = New GridColumn(Movement_CurrentStockReq.Fields.SUPPLIERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New GridColumn(Movement_CurrentStockReq.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The hidden child columns mirror the parent's ID set but take
        ' JobProduct_StockRequiredList constants. IsConsumable replaces IsPurchaseReq as the
        ' hidden CheckBox column.
        Grid_Columns.Child.ClientID = New GridColumn(JobProduct_StockRequiredList.Fields.CLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.Child.IsConsumable = New GridColumn(JobProduct_StockRequiredList.Fields.ISCONSUMABLE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.Child.JobID = New GridColumn(JobProduct_StockRequiredList.Fields.JOBID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.Child.ProductID = New GridColumn(JobProduct_StockRequiredList.Fields.PRODUCTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.Child.ProductTypeID = New GridColumn(JobProduct_StockRequiredList.Fields.PRODUCTTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.Child.RowNo = New GridColumn(JobProduct_StockRequiredList.Fields.ROWNO, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.Child.SupplierID = New GridColumn(JobProduct_StockRequiredList.Fields.SUPPLIERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.Child.TrafficLightID = New GridColumn(JobProduct_StockRequiredList.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        'Columns we want to display in the grid
        Grid_Columns.ProductTypeName = New GridColumn(Movement_CurrentStockReq.Fields.PRODUCTTYPENAME, ColumnType.Text, "Product Type", Nothing, PinnedColumnPosition.Left, PermissionType.Edit, False, False, False, False, 25, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Most text columns pass Nothing as the fourth argument and a number (25, 50 or 100) as
        ' the eleventh, while numeric and checkbox columns do the reverse. Child.StartDate is the
        ' exception: it is a Text column that passes 90 in the fourth position.
        Grid_Columns.ProductName = New GridColumn(Movement_CurrentStockReq.Fields.PRODUCTNAME, ColumnType.Text, "Product", Nothing, PinnedColumnPosition.Left, PermissionType.Edit, False, False, False, False, 50, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The literal "PostSeparator40986" serves as both property name and column name. Unlike
        ' the data columns around it, it passes no caption and no security group string.
        Grid_Columns.PostSeparator40986 = New GridColumn("PostSeparator40986", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductOptionName = New GridColumn(Movement_CurrentStockReq.Fields.PRODUCTOPTIONNAME, ColumnType.Text, "Product Option", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 100, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductCode = New GridColumn(Movement_CurrentStockReq.Fields.PRODUCTCODE, ColumnType.Text, "Supplier Code", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 50, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Centred with MiddleCenter, as is Child.StartDate. Numeric columns here are right-aligned
        ' and the other text columns left-aligned.
        Grid_Columns.IsConsumable = New GridColumn(Movement_CurrentStockReq.Fields.ISCONSUMABLE, ColumnType.CheckBox, "Consumable?", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Numeric columns end with a pair of format strings. "#####,###,###,###,##0.##" groups
        ' thousands and keeps at most two decimals with no trailing zeros, so 1234.5 shows as
        ' "1,234.5", 1234.567 as "1,234.57" and 7 as "7".
        Grid_Columns.TargetQty = New GridColumn(Movement_CurrentStockReq.Fields.TARGETQTY, ColumnType.Numeric, "Target" & vbCrLf & "Qty", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.##", "g2", Nothing)
        ' BOM quantities use the one-decimal pattern with "g1" instead of "g2". So 3.27 shows as
        ' "3.3" here but as "3.27" in the stock columns; Child.BOMQty uses the same pair.
        Grid_Columns.BOMQty = New GridColumn(Movement_CurrentStockReq.Fields.BOMQTY, ColumnType.Numeric, "BOM" & vbCrLf & "Qty", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.#", "g1", Nothing)
        Grid_Columns.StockQty = New GridColumn(Movement_CurrentStockReq.Fields.STOCKQTY, ColumnType.Numeric, "Stock Qty", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.##", "g2", Nothing)
        Grid_Columns.UnAllocatedAvailableQty = New GridColumn(Movement_CurrentStockReq.Fields.UNALLOCATEDAVAILABLEQTY, ColumnType.Numeric, "Unallocated" & vbCrLf & "Stock Qty", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.##", "g2", Nothing)
        ' Child.PurchaseQty has the same caption but uses the one-decimal pattern, while this
        ' column uses two. The two grid levels can therefore show one quantity at different
        ' precision.
        Grid_Columns.PurchaseQty = New GridColumn(Movement_CurrentStockReq.Fields.PURCHASEQTY, ColumnType.Numeric, "Pending" & vbCrLf & "Purchase Qty", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.##", "g2", Nothing)
        Grid_Columns.ReqItemQty = New GridColumn(Movement_CurrentStockReq.Fields.REQITEMQTY, ColumnType.Numeric, "Required" & vbCrLf & "Purchase Qty", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.##", "g2", Nothing)
        Grid_Columns.UsedQty = New GridColumn(Movement_CurrentStockReq.Fields.USEDQTY, ColumnType.Numeric, "Used" & vbCrLf & "Prod Qty", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.##", "g2", Nothing)
        Grid_Columns.PendingQty = New GridColumn(Movement_CurrentStockReq.Fields.PENDINGQTY, ColumnType.Numeric, "Pending" & vbCrLf & "Prod Qty", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.##", "g2", Nothing)
        ' Uses the same two-decimal pattern as StockQty, so the current and projected stock
        ' figures line up to the same number of places.
        Grid_Columns.ProjectedStockQty = New GridColumn(Movement_CurrentStockReq.Fields.PROJECTEDSTOCKQTY, ColumnType.Numeric, "Projected" & vbCrLf & "Stock Qty", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.##", "g2", Nothing)
        Grid_Columns.SupplierName = New GridColumn(Movement_CurrentStockReq.Fields.SUPPLIERNAME, ColumnType.Text, "Preferred Supplier", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 100, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' "n0" rounds to a whole number with group separators, so 1250 shows as "1,250" and 12.6
        ' as "13". ReqBatchQty below uses the same pair.
        Grid_Columns.BatchSize = New GridColumn(Movement_CurrentStockReq.Fields.BATCHSIZE, ColumnType.Numeric, "Batch Size", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' "c2" formats as currency with two decimals in the current culture, so 12.5 shows as
        ' 12.50 with that culture's currency symbol.
        Grid_Columns.BatchPrice = New GridColumn(Movement_CurrentStockReq.Fields.BATCHPRICE, ColumnType.Numeric, "Batch Price", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.ReqBatchQty = New GridColumn(Movement_CurrentStockReq.Fields.REQBATCHQTY, ColumnType.Numeric, "Req Batch" & vbCrLf & "Qty", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.LinePrice = New GridColumn(Movement_CurrentStockReq.Fields.LINEPRICE, ColumnType.Numeric, "Estimated" & vbCrLf & "Cost", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.Child.ClientName = New GridColumn(JobProduct_StockRequiredList.Fields.CLIENTNAME, ColumnType.Text, "Client", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 100, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' "#################" has no group separator and no decimal part, so job number 12345
        ' shows as "12345" rather than "12,345".
        Grid_Columns.Child.JobNo = New GridColumn(JobProduct_StockRequiredList.Fields.JOBNO, ColumnType.Numeric, "Job No", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
        ' Both format strings are "dd MMM yyyy": two-digit day, abbreviated month name and
        ' four-digit year, in that order.
        Grid_Columns.Child.StartDate = New GridColumn(JobProduct_StockRequiredList.Fields.STARTDATE, ColumnType.Text, "Job Start Date", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        ' The child level uses the one-decimal pattern for each of its quantities except
        ' AvailableQty, which uses two decimals like the parent's stock columns.
        Grid_Columns.Child.BOMQty = New GridColumn(JobProduct_StockRequiredList.Fields.BOMQTY, ColumnType.Numeric, "BOM" & vbCrLf & "Qty", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.#", "g1", Nothing)
        Grid_Columns.Child.AvailableQty = New GridColumn(JobProduct_StockRequiredList.Fields.AVAILABLEQTY, ColumnType.Numeric, "Available" & vbCrLf & "Stock Qty", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.##", "g2", Nothing)
        Grid_Columns.Child.PurchaseQty = New GridColumn(JobProduct_StockRequiredList.Fields.PURCHASEQTY, ColumnType.Numeric, "Pending" & vbCrLf & "Purchase Qty", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.#", "g1", Nothing)
        ' Captioned "Additional Req Qty". Its property name RequiredQty has no parent counterpart;
        ' the parent's nearest column is ReqItemQty.
        Grid_Columns.Child.RequiredQty = New GridColumn(JobProduct_StockRequiredList.Fields.REQUIREDQTY, ColumnType.Numeric, "Additional" & vbCrLf & "Req Qty", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.#", "g1", Nothing)
        Grid_Columns.Child.UsedQty = New GridColumn(JobProduct_StockRequiredList.Fields.USEDQTY, ColumnType.Numeric, "Used" & vbCrLf & "Prod Qty", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.#", "g1", Nothing)
        ' The last data column of the child level; the row-action button columns follow.
        Grid_Columns.Child.PendingQty = New GridColumn(JobProduct_StockRequiredList.Fields.PENDINGQTY, ColumnType.Numeric, "Pending" & vbCrLf & "Prod Qty", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.#", "g1", Nothing)

        'Open-Up Row Actions
        Grid_Columns.Child.ViewJobProductButton = New GridColumn("GRID_VIEWJOBPRODUCTBUTTON", ColumnType.Button, "View BOM >>", 87, PinnedColumnPosition.Right, PermissionType.ReadOnly, True, False, False, False, Nothing, Nothing, Nothing, "Bill of Materials", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Like the child-level "View BOM >>" button just above, this column is pinned right and
        ' ReadOnly. The column carries the "Universal Full Access" group string, while each of its
        ' three menu items has its own group ("Product Prices", "Products", "Stock"). Each item
        ' repeats "GridDropdownButton", the column's name, as its fourth argument, so renaming the
        ' column means changing those three strings too.
        Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {
            New DropDownButtonMenuItem("GRID_VIEWSUPPLIERPRODUCTBUTTON", "Supplier Prices >>", Nothing, "GridDropdownButton", "Product Prices", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
            New DropDownButtonMenuItem("GRID_EDITPRODUCTBUTTON", "Product >>", Nothing, "GridDropdownButton", "Products", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
            New DropDownButtonMenuItem("GRID_VIEWSTOCK_MANAGEBUTTON", "Manage Stock >>", Nothing, "GridDropdownButton", "Stock", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)
        }, Nothing, Nothing, Nothing)

        ' Passed the Grid_Columns type rather than column objects, so the shared properties are
        ' the only place the definitions live. Moving this call above the column assignments would
        ' leave those properties Nothing, or holding a previous instance's columns, when the grid
        ' is made. It also receives PRODUCTID and ROWNO from Movement_CurrentStockReq and JOBID
        ' and ROWNO from JobProduct_StockRequiredList, matching the parent and Child column sets.
        Me.Grid = New Grid("Grid", GetType(Grid_Columns), Movement_CurrentStockReq.Fields.PRODUCTID, PermissionType.ReadOnly, False, True, True, True, False, False, "Purchasing", False, JobProduct_StockRequiredList.Fields.JOBID, Movement_CurrentStockReq.Fields.ROWNO, JobProduct_StockRequiredList.Fields.ROWNO, False, False)

        ' The list puts GridTab before ReportTab. The second argument "Grid" equals GridTab.Name
        ' as set earlier.
        Me.Tabs = New TabStrip(New List(Of Tab) From {Me.GridTab, Me.ReportTab}, "Grid")
        ' Must follow the TabStrip creation because it is called on Me.Tabs, which is Nothing
        ' until the line above. This is the only place the stored configuration is used.
        Me.Tabs.UseCustomKeyHandlers(Me._cfg)
    End Sub


End Class
End Namespace
