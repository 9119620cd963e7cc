' Builds every control of the purchase order list screen in one constructor and exposes them
' through the IFields properties: the header labels, the filter panel buttons and filter inputs,
' two tabs joined in a tab strip, and the main grid. The grid's column definitions live as Shared
' properties of the nested Grid_Columns structure. The constructor fills those properties before
' it creates the Grid, which receives the structure's type, so that order must hold. Because the
' properties are Shared, each new Fields instance replaces the column objects that every caller
' sees through Grid_Columns. The stored Configuration is used only to set up the tab strip's key
' handlers.
Imports ZALRONOR.Common.Reports.PurchaseOrder.Excel
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports ZALRONOR.Common.DAL.Silos
Imports Telerik.WinControls.GridView
Imports Telerik.WinControls.UI
Namespace PurchaseOrder.List
''' <summary>
''' A set of Fields for use in the List screen for Purchase Orders
''' </summary>
''' <remarks></remarks>
Public Class Fields
    Implements IFields

    'Hidden variable for accessing Configuration
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Constructor that forces the use of Configuration
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(configuration As Configuration)
        'Make sure we have access to Config
        _cfg = configuration

        '
        'Header Panel Fields
        ' 

        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Purchase Orders"}
        ' Unlike the title label, this label gets no caption here, so its text has to be assigned
        ' after construction.
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The caption is built once, when the object is constructed, as the display name, a spaced
        ' dash and the role, so a name N and role R show as "N - R"; a later change of user is not
        ' reflected. AutoSize is off, so the TopRight alignment applies within bounds set by the
        ' layout rather than to a box sized to the text.
        HeaderPanelUserInfoLabel = New Label() With {.Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        '
        'Filter Panel Fields
        '
        FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
        ' Carries the same caption as the expanded label but draws it vertically, so it reads down
        ' a narrow strip.
        FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        ' This and the expand button use the same height of 29 as the Filter, Clear and Add
        ' Purchase Order buttons, which keeps the row of panel buttons even.
        FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
        ' The Filter and Clear buttons are the only filter panel buttons with an ampersand in the
        ' caption.
        FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
        ' Starts with an empty caption and is drawn in bold 8-point text. FromArgb with three
        ' arguments sets red, green and blue to 255, 247 and 91 at full opacity, giving a pale
        ' yellow.
        Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}
        ' The three filter panel labels get Editable as their design permission type. The header
        ' labels and the four panel buttons get no permission setting here.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable

        '
        'Tab
        '
        GridTab = New Tab() With {.Name = "Grid", .Caption = "Purchase Orders"} : GridTab.ControlPermissions.SecurityGroup = "Purchasing"
        ' Both tabs carry the Purchasing security group, as do the add button, the grid and every
        ' visible grid column. Only the name "Grid" is referred to again, where the tab strip is
        ' created.
        ReportTab = New Tab() With {.Name = "Report", .Caption = "Report"} : ReportTab.ControlPermissions.SecurityGroup = "Purchasing"

        '
        '  Filter Panel Custom Fields
        '
        AddPurchaseOrderButton = New Button() With {.Caption = "&Add Purchase Order", .Name = "AddPurchaseOrder", .Height = 29, .IsDataAction = True} : AddPurchaseOrderButton.ControlPermissions.SecurityGroup = "Purchasing"
        ' Holds an Integer, shown with format d0 as plain digits. The limits are Decimal literals
        ' (D suffix) of plus and minus two billion, which lie inside the Int32 range of about
        ' ±2,147,483,647. IsFilter marks it as a filter input, like every other input in this
        ' block.
        PurchaseorderNoFilterTextBox = New MaskedNumericTextBox(Of Integer)() With {.Name = "PurchaseorderNoFilterTextBox", .FormatString = "d0", .MinValue = -2000000000D, .MaxValue = 2000000000D, .IsFilter = True, .Height = 23} : PurchaseorderNoFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
        ' Each filter input has a matching _Label in white text, and every input and label in this
        ' block gets the Editable design permission.
        PurchaseorderNoFilterTextBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Purchase No:"} : PurchaseorderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
        ' The constructor adds no items to any of the three filter combo boxes, so their lists
        ' start empty until they are loaded.
        SupplierIDFilterComboBox = New ComboBox() With {.Name = "SupplierIDFilterComboBox", .IsFilter = True, .Height = 23} : SupplierIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
        SupplierIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Supplier:"} : SupplierIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
        ' Declared the same way as the supplier combo box, with IsFilter set and a height of 23.
        PurchaseByUIDFilterComboBox = New ComboBox() With {.Name = "PurchaseByUIDFilterComboBox", .IsFilter = True, .Height = 23} : PurchaseByUIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
        PurchaseByUIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Purchase By:"} : PurchaseByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
        ' The Status filter combo box matches the grid's hidden Integer OrderStatusID column and
        ' its visible OrderStatusName column by name.
        OrderStatusIDFilterComboBox = New ComboBox() With {.Name = "OrderStatusIDFilterComboBox", .IsFilter = True, .Height = 23} : OrderStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
        OrderStatusIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Status:"} : OrderStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
        ' The limits come from CDate on a string, which parses by the current culture. Because day
        ' and month are both 01, "01/01/2000" gives 1 January 2000 whether the culture reads day
        ' or month first. The same holds for the 2050 limit. Display uses dd/MM/yyyy, so the day
        ' is shown first.
        OrderFromDateFilterDatePicker = New DatePicker() With {.Name = "OrderFromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/2000"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23} : OrderFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
        OrderFromDateFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "Order Date From:"} : OrderFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
        ' Has the same range and format as the From picker. Nothing in this class makes the To
        ' date fall on or after the From date.
        OrderToDateFilterDatePicker = New DatePicker() With {.Name = "OrderToDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/2000"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23} : OrderToDateFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
        OrderToDateFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "Order Date To:"} : OrderToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
        ' The delivery date pair repeats the order date pair's format, range, height and filter
        ' flag.
        DeliveryFromDateFilterDatePicker = New DatePicker() With {.Name = "DeliveryFromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/2000"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23} : DeliveryFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
        DeliveryFromDateFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "Delivery Date From:"} : DeliveryFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
        ' As with the order dates, no rule here links this To date to the Delivery From date.
        DeliveryToDateFilterDatePicker = New DatePicker() With {.Name = "DeliveryToDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/2000"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23} : DeliveryToDateFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
        DeliveryToDateFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "Delivery Date To:"} : DeliveryToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable

        '
        '  Grid Custom Fields
        '
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Together with COLUMN_ISVALID, this and the next four columns are Text columns with the
        ' Invisible permission type. Their literal names carry the COLUMN_ prefix rather than
        ' coming from the PurchaseOrder_List field constants.
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Unlike the other hidden columns, this one has a width of 21 and is pinned to the left.
        ' It is still Invisible.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, Security.PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The Integer id columns take their names from PurchaseOrder_List.Fields constants and are
        ' Invisible. Readers can still get the raw values from them while users see only the text
        ' columns.
        Grid_Columns.OrderStatusID = New GridColumn(PurchaseOrder_List.Fields.ORDERSTATUSID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PurchaseByUID = New GridColumn(PurchaseOrder_List.Fields.PURCHASEBYUID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The same PURCHASEORDERID constant is passed to the Grid constructor below, so this
        ' hidden column and that argument share one name.
        Grid_Columns.PurchaseOrderID = New GridColumn(PurchaseOrder_List.Fields.PURCHASEORDERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Holds the order number as an Integer and is hidden. The visible PO No column shows it
        ' through the separate PURCHASEORDERNOTEXT field.
        Grid_Columns.PurchaseOrderNo = New GridColumn(PurchaseOrder_List.Fields.PURCHASEORDERNO, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SupplierID = New GridColumn(PurchaseOrder_List.Fields.SUPPLIERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Declared like the other hidden Integer columns.
        Grid_Columns.TrafficLightID = New GridColumn(PurchaseOrder_List.Fields.TRAFFICLIGHTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This and the other visible data columns are ReadOnly and belong to the Purchasing group.
        Grid_Columns.PurchaseOrderNoText = New GridColumn(PurchaseOrder_List.Fields.PURCHASEORDERNOTEXT, ColumnType.Text, "PO No", Nothing, PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 21, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Takes a fixed width of 140 and centres its content. Both format strings are "dd MMM yyyy
        ' HH:mm": two-digit day, abbreviated month name, four-digit year and 24-hour time. The
        ' caption keeps a trailing space after "Date".
        Grid_Columns.OrderDateTime = New GridColumn(PurchaseOrder_List.Fields.ORDERDATETIME, ColumnType.Text, "Order Date ", 140, PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' Leaves width as Nothing, like the other text columns that pass a number in the later
        ' slot instead.
        Grid_Columns.SupplierName = New GridColumn(PurchaseOrder_List.Fields.SUPPLIERNAME, ColumnType.Text, "Supplier", Nothing, PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DeliveryLocationName = New GridColumn(PurchaseOrder_List.Fields.DELIVERYLOCATIONNAME, ColumnType.Text, "Delivery Location", Nothing, PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf splits the header over two lines, "Purchase" above "By". The scheduled delivery
        ' and total columns do the same.
        Grid_Columns.PurchaseByUserInitials = New GridColumn(PurchaseOrder_List.Fields.PURCHASEBYUSERINITIALS, ColumnType.Text, "Purchase" & vbCrLf & "By", Nothing, PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 4, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Uses the same width, centring and date-time format strings as the order date column, so
        ' the two dates line up in style.
        Grid_Columns.ScheduledDeliveryDateTime = New GridColumn(PurchaseOrder_List.Fields.SCHEDULEDDELIVERYDATETIME, ColumnType.Text, "Scheduled" & vbCrLf & "Delivery Date", 140, PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' The only Numeric column, right-aligned and 90 wide. The c2 format shows currency with
        ' two decimals in the current culture, so 1234.5 appears as 1,234.50 with the culture's
        ' currency symbol and grouping.
        Grid_Columns.TotalExcVAT = New GridColumn(PurchaseOrder_List.Fields.TOTALEXCVAT, ColumnType.Numeric, "Total" & vbCrLf & "Exc VAT", 90, PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' Shows the status as text, while the matching OrderStatusID stays hidden.
        Grid_Columns.OrderStatusName = New GridColumn(PurchaseOrder_List.Fields.ORDERSTATUSNAME, ColumnType.Text, "Order Status", Nothing, PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A Button column showing ">>", 28 wide and pinned to the right so it stays in view while
        ' scrolling. Its permission type is Editable, unlike the ReadOnly data columns. Its name
        ' is a literal because it maps to no PurchaseOrder_List field.
        Grid_Columns.EditPurchaseOrderButton = New GridColumn("GRID_EDITPURCHASEORDERBUTTON", ColumnType.Button, ">>", 28, PinnedColumnPosition.Right, Security.PermissionType.Editable, True, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        '
        '  GRID Fields
        '
        Grid = New Grid("Grid", GetType(Grid_Columns), PurchaseOrder_List.Fields.PURCHASEORDERID, Security.PermissionType.Editable, False, False, True, False, False, False, "Purchasing", False, Nothing, Nothing, Nothing, False, False)

        '
        'Tab Strip Fields
        '
        Tabs = New TabStrip(New List(Of Tab)({GridTab, ReportTab}), "Grid")
        ' The stored configuration is used only in this call, after the tab strip has been given
        ' both tabs and the name "Grid".
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

#Region "Properties"

    '
    'Make sure to declare any custom Fields here
    '
    
#Region "Header Panel Properties"

    'Header Panel Controls

    ''' <summary>
    ''' Title Label for Header Panel
    ''' </summary>
    ''' <remarks></remarks>
    Public Property HeaderPanelTitleLabel() As Label Implements IFields.HeaderPanelTitleLabel

    ''' <summary>
    ''' Subtitle Label for Header Panel
    ''' </summary>
    ''' <remarks></remarks>
    Public Property HeaderPanelSubTitleLabel() As Label Implements IFields.HeaderPanelSubTitleLabel

    ''' <summary>
    ''' Username Label for Header Panel
    ''' </summary>
    ''' <remarks></remarks>
    Public Property HeaderPanelUserInfoLabel() As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region ' Header Panel Properties

#Region "Filter Panel Properties"

    'Filter Panel Controls

    ''' <summary>
    ''' Clear Button for Filter Panel
    ''' </summary>
    ''' <remarks></remarks>
    Public Property FilterPanelClearButton() As Button Implements IFields.FilterPanelClearButton

    ''' <summary>
    ''' Filter Button for Filter Panel
    ''' </summary>
    ''' <remarks></remarks>
    Public Property FilterPanelFilterButton() As Button Implements IFields.FilterPanelFilterButton

    ''' <summary>
    ''' Filters Label for Expanded Filter Panel
    ''' </summary>
    ''' <remarks></remarks>
    Public Property FilterPanelExpandedFilterLabel() As Label Implements IFields.FilterPanelExpandedFilterLabel

    ''' <summary>
    ''' Filters Label for Collapsed Filter Panel
    ''' </summary>
    ''' <remarks></remarks>
    Public Property FilterPanelCollapsedFilterLabel() As Label Implements IFields.FilterPanelCollapsedFilterLabel

    ''' <summary>
    ''' Collapse Button for Filter Panel
    ''' </summary>
    ''' <remarks></remarks>
    Public Property FilterPanelCollapseButton() As Button Implements IFields.FilterPanelCollapseButton

    ''' <summary>
    ''' Expand Button for Filter Panel
    ''' </summary>
    ''' <remarks></remarks>
    Public Property FilterPanelExpandButton() As Button Implements IFields.FilterPanelExpandButton

    ''' <summary>
    ''' Backs the label created with an empty caption in the filter panel block.
    ''' </summary>
    Public Property Filter_ValidationLabel() As Label Implements IFields.Filter_ValidationLabel

#End Region ' Filter Panel Properties

    ''' <summary>
    ''' The auto-property initializer runs before the constructor body, so the screen id is already
    ''' set when the constructor runs. The nullable type lets it hold no id at all.
    ''' </summary>
    Public Property AppScreenID() As Integer? = 2335 Implements IFields.AppScreenID

    ''' <summary>
    ''' Assigned at the end of the constructor, after both tabs exist.
    ''' </summary>
    Public Property Tabs() As TabStrip Implements IFields.Tabs

    ''' <summary>
    ''' Placed first in the list handed to the tab strip.
    ''' </summary>
    Public Property GridTab() As Tab
    ''' <summary>
    ''' Placed second in the tab strip list.
    ''' </summary>
    Public Property ReportTab() As Tab

#Region "Filter Panel Custom Properties"
    ''' <summary>
    ''' Not assigned in this class's constructor, so it stays Nothing until it is set elsewhere.
    ''' </summary>
    Public Property Report_TabReport() As Report

    ''' <summary>
    ''' AddPurchaseOrder Button Filter Property
    ''' </summary>
    ''' <remarks></remarks>
     Public Property AddPurchaseOrderButton() As Button


    ''' <summary>
    ''' PurchaseorderNo Filter Property
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PurchaseorderNoFilterTextBox() As MaskedNumericTextBox(Of Integer)
    ''' <summary>
    ''' Carries the caption "Purchase No:".
    ''' </summary>
    Public Property PurchaseorderNoFilterTextBox_Label() As Label

    ''' <summary>
    ''' SupplierID ComboBox Filter Property
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SupplierIDFilterComboBox() As ComboBox
    ''' <summary>
    ''' Carries the caption "Supplier:".
    ''' </summary>
    Public Property SupplierIDFilterComboBox_Label() As Label

    ''' <summary>
    ''' PurchaseByUID ComboBox Filter Property
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PurchaseByUIDFilterComboBox() As ComboBox
    ''' <summary>
    ''' Carries the caption "Purchase By:".
    ''' </summary>
    Public Property PurchaseByUIDFilterComboBox_Label() As Label

    ''' <summary>
    ''' OrderStatusID ComboBox Filter Property
    ''' </summary>
    ''' <remarks></remarks>
    Public Property OrderStatusIDFilterComboBox() As ComboBox
    ''' <summary>
    ''' Carries the caption "Status:".
    ''' </summary>
    Public Property OrderStatusIDFilterComboBox_Label() As Label

    ''' <summary>
    ''' OrderFromDate DatePicker Filter Property
    ''' </summary>
    ''' <remarks></remarks>
    Public Property OrderFromDateFilterDatePicker() As DatePicker
    ''' <summary>
    ''' Carries the caption "Order Date From:".
    ''' </summary>
    Public Property OrderFromDateFilterDatePicker_Label() As Label

    ''' <summary>
    ''' OrderToDate DatePicker Filter Property
    ''' </summary>
    ''' <remarks></remarks>
    Public Property OrderToDateFilterDatePicker() As DatePicker
    ''' <summary>
    ''' Carries the caption "Order Date To:".
    ''' </summary>
    Public Property OrderToDateFilterDatePicker_Label() As Label

    ''' <summary>
    ''' DeliveryFromDate DatePicker Filter Property
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DeliveryFromDateFilterDatePicker() As DatePicker
    ''' <summary>
    ''' Carries the caption "Delivery Date From:".
    ''' </summary>
    Public Property DeliveryFromDateFilterDatePicker_Label() As Label

    ''' <summary>
    ''' DeliveryToDate DatePicker Filter Property
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DeliveryToDateFilterDatePicker() As DatePicker
    ''' <summary>
    ''' Carries the caption "Delivery Date To:". All eight filter labels use white text and no font
    ''' override.
    ''' </summary>
    Public Property DeliveryToDateFilterDatePicker_Label() As Label


#End Region

#Region "Grid Custom Properties"
    ''' <summary>
    ''' Main Grid Property 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Grid() As Grid
#End Region
#End Region ' Properties

    ''' <summary>
    ''' Columns of the Main Grid
    ''' </summary>
    ''' <remarks></remarks>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' Shared auto-properties, so they hold one value per application rather than one per
        ''' Fields object. They stay Nothing until a Fields constructor runs.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID() As GridColumn
        Public Shared Property COLUMN_HASCHANGED() As GridColumn
        Public Shared Property COLUMN_ISDELETED() As GridColumn
        Public Shared Property COLUMN_ERRORFLAG() As GridColumn
        ''' <summary>
        ''' The only hidden column given a width and a pinned position.
        ''' </summary>
        Public Shared Property COLUMN_ERRORBUTTON() As GridColumn
        Public Shared Property COLUMN_ERRORTEXT() As GridColumn
        ''' <summary>
        ''' This property and the five after it are the hidden Integer id columns.
        ''' </summary>
        Public Shared Property OrderStatusID() As GridColumn
        Public Shared Property PurchaseByUID() As GridColumn
        ''' <summary>
        ''' Named by the same constant that the Grid constructor receives.
        ''' </summary>
        Public Shared Property PurchaseOrderID() As GridColumn
        Public Shared Property PurchaseOrderNo() As GridColumn
        Public Shared Property SupplierID() As GridColumn
        Public Shared Property TrafficLightID() As GridColumn
        ''' <summary>
        ''' This property through OrderStatusName are the visible ReadOnly columns, in the order the
        ''' constructor builds them.
        ''' </summary>
        Public Shared Property PurchaseOrderNoText() As GridColumn
        Public Shared Property OrderDateTime() As GridColumn
        Public Shared Property SupplierName() As GridColumn
        Public Shared Property DeliveryLocationName() As GridColumn
        Public Shared Property PurchaseByUserInitials() As GridColumn
        Public Shared Property ScheduledDeliveryDateTime() As GridColumn
        ''' <summary>
        ''' The only Numeric column in the structure.
        ''' </summary>
        Public Shared Property TotalExcVAT() As GridColumn
        Public Shared Property OrderStatusName() As GridColumn
        ''' <summary>
        ''' Assigned last in the constructor, just before the Grid that is given this structure's
        ''' type.
        ''' </summary>
        Public Shared Property EditPurchaseOrderButton() As GridColumn
    End Structure

End Class
End Namespace
