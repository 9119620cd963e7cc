' Builds, in one constructor, every control for a purchase-order-line analysis list screen: header
' labels, a collapsible filter panel with its buttons, nine filter inputs each paired with a
' caption label, a two-tab strip, and a grid whose columns are shared properties on the nested
' Grid_Columns structure. Nothing here loads data or handles events; the constructor only creates
' and configures objects that other code reads through the properties afterwards. Order inside New
' matters: the configuration is stored first because the tab strip uses it at the very end, and
' every Grid_Columns property is assigned before GetType(Grid_Columns) is passed to the Grid.
' Because the column properties are Shared, constructing a second Fields replaces the column
' objects seen through the first.
Imports ZALRONOR.Common
Imports SiloFields = ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_Analysis.Fields
Imports ZALRONOR.Common.Forms

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Imports Telerik.WinControls.UI

Namespace PurchaseOrderAnalysis.List
''' <summary>
''' Implements IFields, so code written against that interface can reach the header, filter-panel,
''' tab and grid controls; the filter inputs, their labels and Report_TabReport are extra public
''' members outside that contract.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Stored first in New so it is already set when Tabs.UseCustomKeyHandlers runs as the
    ''' constructor's last step; ReadOnly keeps it fixed for the object's lifetime.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region " IFields "

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    ''' <summary>
    ''' Created with a font and colour but no caption, so it shows nothing until something assigns
    ''' its Caption.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    Public Property FilterPanelClearButton As Button Implements IFields.FilterPanelClearButton
    Public Property FilterPanelFilterButton As Button Implements IFields.FilterPanelFilterButton
    Public Property FilterPanelExpandedFilterLabel As Label Implements IFields.FilterPanelExpandedFilterLabel
    Public Property FilterPanelCollapsedFilterLabel As Label Implements IFields.FilterPanelCollapsedFilterLabel
    Public Property FilterPanelCollapseButton As Button Implements IFields.FilterPanelCollapseButton
    Public Property FilterPanelExpandButton As Button Implements IFields.FilterPanelExpandButton
    Public Property Filter_ValidationLabel As Label Implements IFields.Filter_ValidationLabel

    ''' <summary>
    ''' The inline initializer runs before the constructor body, so the property starts at this
    ''' fixed screen number; as a settable nullable property any caller may still replace it or
    ''' clear it to Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 2358 Implements IFields.AppScreenID

    Public Property Tabs As TabStrip Implements IFields.Tabs
    Public Property GridTab As Tab Implements IFields.GridTab
    Public Property ReportTab As Tab Implements IFields.ReportTab
    ''' <summary>
    ''' Not assigned in the constructor, so it stays Nothing until other code sets it; unlike its
    ''' neighbours in this region it implements no IFields member.
    ''' </summary>
    Public Property Report_TabReport As Common.Reports.PurchaseOrderAnalysis.Excel.Report

#End Region

#Region " Filters "

    ''' <summary>
    ''' Each filter input below is paired with a caption label; the constructor marks every input
    ''' IsFilter and sets DesignPermissionType to Hide on both the input and its label.
    ''' </summary>
    Public Property PurchaseOrderNoFilterTextBox As MaskedNumericTextBox(Of Integer)
    Public Property PurchaseOrderNoFilterTextBox_Label As Label

    Public Property SupplierIDFilterComboBox As ComboBox
    Public Property SupplierIDFilterComboBox_Label As Label

    Public Property ProductTypeIDFilterComboBox As ComboBox
    Public Property ProductTypeIDFilterComboBox_Label As Label

    Public Property ProductIDFilterComboBox As ComboBox
    Public Property ProductIDFilterComboBox_Label As Label

    ''' <summary>
    ''' The order and delivery dates each use a From/To pair of pickers that share the same format
    ''' and the same allowed range.
    ''' </summary>
    Public Property OrderFromDateFilterDatePicker As DatePicker
    Public Property OrderFromDateFilterDatePicker_Label As Label

    Public Property OrderToDateFilterDatePicker As DatePicker
    Public Property OrderToDateFilterDatePicker_Label As Label

    Public Property DeliveryFromDateFilterDatePicker As DatePicker
    Public Property DeliveryFromDateFilterDatePicker_Label As Label

    Public Property DeliveryToDateFilterDatePicker As DatePicker
    Public Property DeliveryToDateFilterDatePicker_Label As Label

    Public Property OrderStatusIDFilterComboBox As ComboBox
    Public Property OrderStatusIDFilterComboBox_Label As Label

#End Region

#Region " Grid "

    ''' <summary>
    ''' Built at the end of the constructor from the Grid_Columns type, after every column property
    ''' has been filled.
    ''' </summary>
    Public Property Grid As Grid Implements IFields.Grid

    ''' <summary>
    ''' Holds no instance data: all members are Shared properties, and the Grid receives the
    ''' structure's Type rather than an instance, so the column set is whatever these properties
    ''' hold when the Grid is constructed.
    ''' </summary>
    Friend Structure Grid_Columns

#Region " Inherited columns "

        ''' <summary>
        ''' Six bookkeeping columns, all AlwaysHide text columns named by literal strings rather
        ''' than SiloFields constants.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

#End Region

#Region " Data columns "

        ''' <summary>
        ''' Numeric ID columns, hidden with AlwaysHide, come first; the captioned columns that
        ''' follow are the ones set to View, with the two separators splitting the left-pinned and
        ''' right-pinned groups.
        ''' </summary>
        Public Shared Property OrderStatusID As GridColumn
        Public Shared Property ProductID As GridColumn
        Public Shared Property ProductTypeID As GridColumn
        Public Shared Property PurchaseOrderID As GridColumn
        Public Shared Property PurchaseOrderLineID As GridColumn
        Public Shared Property PurchaseOrderNo As GridColumn
        Public Shared Property SupplierID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property PurchaseOrderLineNoText As GridColumn
        ''' <summary>
        ''' Separator columns carry no data field; their literal names are used both as the property
        ''' name here and as the column name passed in the constructor.
        ''' </summary>
        Public Shared Property PostSeparator41235 As GridColumn
        Public Shared Property SupplierName As GridColumn
        Public Shared Property OrderDateTime As GridColumn
        Public Shared Property ScheduledDeliveryDateTime As GridColumn
        Public Shared Property ProductTypeName As GridColumn
        Public Shared Property ProductName As GridColumn
        Public Shared Property ProductOptionName As GridColumn
        Public Shared Property IsConsumable As GridColumn
        Public Shared Property BatchSize As GridColumn
        Public Shared Property BatchQty As GridColumn
        Public Shared Property BatchPrice As GridColumn
        Public Shared Property ItemQty As GridColumn
        Public Shared Property ItemPrice As GridColumn
        Public Shared Property DeliveryItemPrice As GridColumn
        Public Shared Property PreSeparator41222 As GridColumn
        Public Shared Property LinePrice As GridColumn
        Public Shared Property TotalLinePrice As GridColumn
        Public Shared Property OrderStatusName As GridColumn

#End Region

#Region " Custom columns "

        ''' <summary>
        ''' The only column of type Button; its name is a literal with a GRID_ prefix rather than a
        ''' SiloFields constant, so it has no data field behind it.
        ''' </summary>
        Public Shared Property EditPurchaseOrderButton As GridColumn

#End Region
    End Structure

#End Region

    ''' <summary>
    ''' Creates the controls in the order the header, the filter panel, the tabs, the filter inputs,
    ''' the grid columns, the grid and finally the tab strip; the last two steps depend on state set
    ''' earlier, as the comments on them explain.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' Only this header label gets a fixed caption; the subtitle below is left empty.
        HeaderPanelTitleLabel = New Label With _
        {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = System.Drawing.Color.White,
            .Caption = "PO Analysis"
        }

        HeaderPanelSubTitleLabel = New Label With _
        {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = System.Drawing.Color.Yellow
        }

        ' The caption is concatenated once at construction, so if the current user's display name
        ' or role changes later, the label keeps the old text; AutoSize False with TopRight
        ' alignment keeps the text at the right edge of a fixed-size box.
        HeaderPanelUserInfoLabel = New Label With _
        {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25, False, False),
            .ForeColor = System.Drawing.Color.White,
            .TextAlignment = System.Drawing.ContentAlignment.TopRight
        }

        FilterPanelExpandedFilterLabel = New Label With _
        {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = System.Drawing.Color.White
        }

        ' Same caption and font as the expanded label, but drawn vertically so it fits the narrow
        ' strip shown when the panel is collapsed.
        FilterPanelCollapsedFilterLabel = New Label With _
        {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = System.Drawing.Color.White,
            .TextOrientation = System.Windows.Forms.Orientation.Vertical
        }

        ' The collapse and expand buttons, labelled with arrow characters, share the 29-pixel
        ' height of the Filter and Clear buttons so all four line up.
        FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
        ' The ampersand follows the WinForms mnemonic convention, marking F in Filter and L in
        ' Clear as access keys rather than showing as literal characters.
        FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

        ' Starts with an empty caption and a bold 8-point font, so it takes up no visible text
        ' until a message is written into it.
        Filter_ValidationLabel = New Label With _
        {
            .Caption = "",
            .Font = StyleHelper.GetFont(8, True, False),
            .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)
        }

        ' The panel labels and the validation label get the same Hide design permission as the
        ' filter inputs created further down.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Hide
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Hide
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Hide

        ' The Name "Grid" must stay equal to the string passed to the TabStrip at the end of the
        ' constructor; renaming one without the other breaks that link.
        GridTab = New Tab With _
        {
            .Name = "Grid",
            .Caption = "PO Analysis"
        }
        ' Both tabs carry the same "Purchasing" security group that the visible grid columns and
        ' the Grid itself are given.
        GridTab.ControlPermissions.SecurityGroup = "Purchasing"

        ReportTab = New Tab With _
        {
            .Name = "Report",
            .Caption = "Report"
        }
        ReportTab.ControlPermissions.SecurityGroup = "Purchasing"

        ' The bounds are Decimal literals (D suffix) of plus and minus two billion, which sit
        ' inside the Int32 range of about 2.147 billion, so any allowed entry fits the Integer
        ' type argument; "d0" shows whole numbers with no group separators.
        PurchaseOrderNoFilterTextBox = New MaskedNumericTextBox(Of Integer) With _
        {
            .Name = "PurchaseOrderNoFilterTextBox",
            .FormatString = "d0",
            .MinValue = -2000000000D,
            .MaxValue = 2000000000D,
            .IsFilter = True,
            .Height = 23
        }
        PurchaseOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hide
        PurchaseOrderNoFilterTextBox_Label = New Label With _
        {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Purchase Order No:"
        }
        PurchaseOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hide


        ' The supplier, product type, product and order status combo boxes are created with no
        ' items; only name, IsFilter and height are set here.
        SupplierIDFilterComboBox = New ComboBox With _
        {
            .Name = "SupplierIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        SupplierIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hide
        SupplierIDFilterComboBox_Label = New Label With _
        {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Supplier:"
        }
        SupplierIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hide


        ProductTypeIDFilterComboBox = New ComboBox With _
        {
            .Name = "ProductTypeIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hide
        ProductTypeIDFilterComboBox_Label = New Label With _
        {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Product Type:"
        }
        ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hide


        ProductIDFilterComboBox = New ComboBox With _
        {
            .Name = "ProductIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        ProductIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hide
        ProductIDFilterComboBox_Label = New Label With _
        {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Product:"
        }
        ProductIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hide


        ' Because day and month are both 01, CDate gives 1 January whether the current culture
        ' reads strings as day-first or month-first, so both range bounds are unambiguous; the
        ' "dd/MM/yyyy" format fixes how the picker shows a date regardless of culture.
        OrderFromDateFilterDatePicker = New DatePicker With _
        {
            .Name = "OrderFromDateFilterDatePicker",
            .FormatString = "dd/MM/yyyy",
            .MinValue = CDate("01/01/2000"),
            .MaxValue = CDate("01/01/2050"),
            .IsFilter = True,
            .Height = 23
        }
        OrderFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Hide
        OrderFromDateFilterDatePicker_Label = New Label With _
        {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Order Date From:"
        }
        OrderFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Hide

        ' The To pickers use the same 2000 to 2050 range as the From pickers; the code here sets
        ' no check that a From date is earlier than its To date.
        OrderToDateFilterDatePicker = New DatePicker With _
        {
            .Name = "OrderToDateFilterDatePicker",
            .FormatString = "dd/MM/yyyy",
            .MinValue = CDate("01/01/2000"),
            .MaxValue = CDate("01/01/2050"),
            .IsFilter = True,
            .Height = 23
        }
        OrderToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Hide
        OrderToDateFilterDatePicker_Label = New Label With _
        {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Order Date To:"
        }
        OrderToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Hide

        DeliveryFromDateFilterDatePicker = New DatePicker With _
        {
            .Name = "DeliveryFromDateFilterDatePicker",
            .FormatString = "dd/MM/yyyy",
            .MinValue = CDate("01/01/2000"),
            .MaxValue = CDate("01/01/2050"),
            .IsFilter = True,
            .Height = 23
        }
        DeliveryFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Hide
        DeliveryFromDateFilterDatePicker_Label = New Label With _
        {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Delivery Date From:"
        }
        DeliveryFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Hide

        DeliveryToDateFilterDatePicker = New DatePicker With _
        {
            .Name = "DeliveryToDateFilterDatePicker",
            .FormatString = "dd/MM/yyyy",
            .MinValue = CDate("01/01/2000"),
            .MaxValue = CDate("01/01/2050"),
            .IsFilter = True,
            .Height = 23
        }
        DeliveryToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Hide
        DeliveryToDateFilterDatePicker_Label = New Label With _
        {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Delivery Date To:"
        }
        DeliveryToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Hide


        OrderStatusIDFilterComboBox = New ComboBox With _
        {
            .Name = "OrderStatusIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        OrderStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hide
        OrderStatusIDFilterComboBox_Label = New Label With _
        {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Order Status:"
        }
        OrderStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hide


        ' All six bookkeeping columns take the same argument list apart from the name; only
        ' COLUMN_ERRORBUTTON differs, with a width of 21 and a left pin, though it is still
        ' AlwaysHide.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.AlwaysHide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' These ID columns are numeric and AlwaysHide, with no caption, width or security group,
        ' so they hold values in the grid without being shown to users.
        Grid_Columns.OrderStatusID = New GridColumn(SiloFields.ORDERSTATUSID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductID = New GridColumn(SiloFields.PRODUCTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductTypeID = New GridColumn(SiloFields.PRODUCTTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PurchaseOrderID = New GridColumn(SiloFields.PURCHASEORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PurchaseOrderLineID = New GridColumn(SiloFields.PURCHASEORDERLINEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PurchaseOrderNo = New GridColumn(SiloFields.PURCHASEORDERNO, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SupplierID = New GridColumn(SiloFields.SUPPLIERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New GridColumn(SiloFields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Pinned left and captioned over two lines through vbCrLf; it and the separator after it
        ' are the only data-side columns pinned left.
        Grid_Columns.PurchaseOrderLineNoText = New GridColumn(SiloFields.PURCHASEORDERLINENOTEXT, ColumnType.Text, "PO" & vbCrLf & "Line No", Nothing, PinnedColumnPosition.Left, PermissionType.View, False, False, False, False, 21, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A 5-pixel separator pinned left, dividing the left-pinned line number from the unpinned
        ' columns that follow.
        Grid_Columns.PostSeparator41235 = New GridColumn("PostSeparator41235", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SupplierName = New GridColumn(SiloFields.SUPPLIERNAME, ColumnType.Text, "Supplier", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 100, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Typed as Text but given the "dd MMM yyyy HH:mm" pattern in both format slots; for
        ' example 5 March 2024 at 14:30 formats as "05 Mar 2024 14:30", with the month
        ' abbreviation following the current culture.
        Grid_Columns.OrderDateTime = New GridColumn(SiloFields.ORDERDATETIME, ColumnType.Text, "Order Date", 140, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        Grid_Columns.ScheduledDeliveryDateTime = New GridColumn(SiloFields.SCHEDULEDDELIVERYDATETIME, ColumnType.Text, "Delivery Date", 140, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        Grid_Columns.ProductTypeName = New GridColumn(SiloFields.PRODUCTTYPENAME, ColumnType.Text, "Product Type", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductName = New GridColumn(SiloFields.PRODUCTNAME, ColumnType.Text, "Product", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductOptionName = New GridColumn(SiloFields.PRODUCTOPTIONNAME, ColumnType.Text, "Product Option", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 100, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A CheckBox column, centred, 60 pixels wide, for the consumable flag.
        Grid_Columns.IsConsumable = New GridColumn(SiloFields.ISCONSUMABLE, ColumnType.CheckBox, "Consumable?", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' "n0" shows a whole number with group separators and no decimals, so 1500 appears as
        ' "1,500" in a culture that groups with commas.
        Grid_Columns.BatchSize = New GridColumn(SiloFields.BATCHSIZE, ColumnType.Numeric, "Batch" & vbCrLf & "Size", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Sums its column using the custom pattern, which adds group separators and shows up to
        ' three decimals only when they are non-zero, so 1234.5 becomes "1,234.5" and 2 becomes
        ' "2"; the other format is "g3", which keeps three significant digits, so 1234.5 would
        ' appear as "1.23E+03" wherever that string is applied.
        Grid_Columns.BatchQty = New GridColumn(SiloFields.BATCHQTY, ColumnType.Numeric, "Batch" & vbCrLf & "Qty", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        ' "c2" is the culture's currency format with two decimals, so 12.5 shows as 12.50 with the
        ' local currency symbol.
        Grid_Columns.BatchPrice = New GridColumn(SiloFields.BATCHPRICE, ColumnType.Numeric, "Batch" & vbCrLf & "Price", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' Uses the same summing pattern and the same "g3" second format as the batch quantity
        ' column.
        Grid_Columns.ItemQty = New GridColumn(SiloFields.ITEMQTY, ColumnType.Numeric, "Item" & vbCrLf & "Qty", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        Grid_Columns.ItemPrice = New GridColumn(SiloFields.ITEMPRICE, ColumnType.Numeric, "Item Price", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.DeliveryItemPrice = New GridColumn(SiloFields.DELIVERYITEMPRICE, ColumnType.Numeric, "Delivery" & vbCrLf & "Item Price", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' A 5-pixel separator pinned right, marking the start of the right-pinned block of line
        ' prices, status and the edit button.
        Grid_Columns.PreSeparator41222 = New GridColumn("PreSeparator41222", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The LINEPRICE field is captioned "Total Line Price" while the TOTALLINEPRICE field on
        ' the next line is captioned "Line Price Inc Delivery"; both are pinned right and summed
        ' with "c2", so footer totals show as currency.
        Grid_Columns.LinePrice = New GridColumn(SiloFields.LINEPRICE, ColumnType.Numeric, "Total Line" & vbCrLf & "Price", 90, PinnedColumnPosition.Right, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.Sum, "c2", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.TotalLinePrice = New GridColumn(SiloFields.TOTALLINEPRICE, ColumnType.Numeric, "Line Price" & vbCrLf & "Inc Delivery", 90, PinnedColumnPosition.Right, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.Sum, "c2", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' Pinned right after the two price columns, so the status stays visible while the unpinned
        ' middle columns scroll horizontally.
        Grid_Columns.OrderStatusName = New GridColumn(SiloFields.ORDERSTATUSNAME, ColumnType.Text, "PO Status", Nothing, PinnedColumnPosition.Right, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Unlike every other column it sets the first boolean argument to True and uses
        ' PermissionType.Hide rather than View or AlwaysHide; it is 28 pixels wide with ">>" as
        ' its caption.
        Grid_Columns.EditPurchaseOrderButton = New GridColumn("GRID_EDITPURCHASEORDERBUTTON", ColumnType.Button, ">>", 28, PinnedColumnPosition.Right, PermissionType.Hide, True, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Must come after every Grid_Columns assignment above, since the Grid gets only the
        ' structure's Type; the PURCHASEORDERLINEID field passed here is the same field as the
        ' hidden PurchaseOrderLineID column.
        Grid = New Grid("Grid", GetType(Grid_Columns), SiloFields.PURCHASEORDERLINEID, PermissionType.Hide, False, False, True, False, False, False, "Purchasing", False, Nothing, Nothing, Nothing, False, False)

        ' The list fixes the tab order as grid then report, and "Grid" matches GridTab's Name set
        ' earlier in the constructor.
        Tabs = New TabStrip(New List(Of Tab)({GridTab, ReportTab}), "Grid")
        ' Runs last and uses _cfg, which is why the configuration field is assigned before
        ' anything else in the constructor.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub
End Class
End Namespace
