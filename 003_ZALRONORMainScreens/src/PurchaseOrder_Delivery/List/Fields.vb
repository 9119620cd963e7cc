' Builds every control, tab and grid column definition for a delivery check-in list over purchase
' orders and their lines, and exposes them through properties, most of which implement IFields, so
' other screen code can place and bind them. The constructor holds all of the logic. It creates
' the header and filter-panel labels and buttons, then the two tabs, then the supplier, PO number
' and delivery date filter inputs, then the grid's column objects, and only after those the grid
' and the tab strip. Column objects are kept in Shared properties of the nested Grid_Columns
' structure for parent rows and Grid_Columns.Child for line rows, so they belong to the type
' rather than to any Fields instance, and the grid receives that structure's type. The one stored
' dependency, the configuration, is used only at the end, to install key handlers on the tab
' strip.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Silos

Namespace PurchaseOrder_Delivery.List
    ''' <summary>
    ''' Holds the screen's controls as auto-implemented properties; GridTab, CheckInSheetTab and
    ''' CheckInSheet_TabReport implement no IFields member, so they are reachable only through this
    ''' class itself.
    ''' </summary>
    Public Class Fields
        Implements IFields

#Region "Private"
        ''' <summary>
        ''' ReadOnly, so it can only be assigned in the constructor; its sole use in this class is
        ''' the Tabs.UseCustomKeyHandlers call at the end of construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
#End Region

#Region "Properties"

        ''' <summary>
        ''' Header Panel Title
        ''' </summary>
        ''' <returns></returns>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel

        ''' <summary>
        ''' Header Panel Sub Title
        ''' </summary>
        ''' <returns></returns>
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel

        ''' <summary>
        ''' Header Panel User Info
        ''' </summary>
        ''' <returns></returns>
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Filter Panel Clear Button
        ''' </summary>
        ''' <returns></returns>
        Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.FilterPanelClearButton

        ''' <summary>
        ''' Filter Panel Filter Button
        ''' </summary>
        ''' <returns></returns>
        Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.FilterPanelFilterButton


        ''' <summary>
        ''' Filter Panel Expanded Filters Label
        ''' </summary>
        ''' <returns></returns>
        Public Property FilterPanelExpandedFilterLabel As Label Implements IFields.FilterPanelExpandedFilterLabel

        ''' <summary>
        ''' Filter Panel Collapsed Filters Label
        ''' </summary>
        ''' <returns></returns>
        Public Property FilterPanelCollapsedFilterLabel As Label Implements IFields.FilterPanelCollapsedFilterLabel

        ''' <summary>
        ''' Filter Panel Collapse Buttonn
        ''' </summary>
        ''' <returns></returns>
        Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.FilterPanelCollapseButton

        ''' <summary>
        ''' Filter Panel Expand Button
        ''' </summary>
        ''' <returns></returns>
        Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.FilterPanelExpandButton


        ''' <summary>
        ''' "Filter Validation" label.
        ''' </summary>
        ''' <returns></returns>
        Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.Filter_ValidationLabel


        ''' <summary>
        ''' Gets or sets the ID for this screen in the database.
        ''' </summary>
        ''' <returns></returns>
        Public Property AppScreenID As Integer? = 2359 Implements IFields.AppScreenID

        ''' <summary>
        ''' Tabs
        ''' </summary>
        ''' <returns></returns>
        Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip Implements IFields.Tabs


        ''' <summary>
        ''' Grid Tab
        ''' </summary>
        ''' <returns></returns>
        Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab

        ''' <summary>
        ''' Check-In Sheet Tab
        ''' </summary>
        Public Property CheckInSheetTab As Tab

        ''' <summary>
        ''' Check-In Sheet Tab Report
        ''' </summary>
        Public Property CheckInSheet_TabReport As Common.Reports.DeliveryCheckInSheet.Custom.Report


        ''' <summary>
        ''' SupplierIDFilterComboBox
        ''' </summary>
        ''' <returns></returns>
        Public Property SupplierIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox Implements IFields.SupplierIDFilterComboBox


        ''' <summary>
        ''' SupplierIDFilterComboBox - Label
        ''' </summary>
        ''' <returns></returns>
        Public Property SupplierIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.SupplierIDFilterComboBox_Label


        ''' <summary>
        ''' PurchaseOrderNoFilterTextBox
        ''' </summary>
        ''' <returns></returns>
        Public Property PurchaseOrderNoFilterTextBox As MaskedNumericTextBox(Of Integer) Implements IFields.PurchaseOrderNoFilterTextBox


        ''' <summary>
        ''' PurchaseOrderNoFilterTextBox - Label
        ''' </summary>
        ''' <returns></returns>
        Public Property PurchaseOrderNoFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.PurchaseOrderNoFilterTextBox_Label


        ''' <summary>
        ''' DeliveryDateFromFilterDatePicker
        ''' </summary>
        ''' <returns></returns>
        Public Property DeliveryFromDateFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker Implements IFields.DeliveryFromDateFilterDatePicker


        ''' <summary>
        ''' DeliveryDateFromFilterDatePicker - Label
        ''' </summary>
        ''' <returns></returns>
        Public Property DeliveryFromDateFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.DeliveryFromDateFilterDatePicker_Label


        ''' <summary>
        ''' DeliveryDateToFilterDatePicker
        ''' </summary>
        ''' <returns></returns>
        Public Property DeliveryToDateFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker Implements IFields.DeliveryToDateFilterDatePicker


        ''' <summary>
        ''' DeliveryToDateFilterDatePicker - Label
        ''' </summary>
        ''' <returns></returns>
        Public Property DeliveryToDateFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.DeliveryToDateFilterDatePicker_Label


        ''' <summary>
        ''' IsDeliveryCheckin filter PO
        ''' </summary>
        ''' <returns></returns>
        Public Property IsDeliveryCheckinFilter As Boolean Implements IFields.IsDeliveryCheckinFilter

        ''' <summary>
        ''' Gets or sets the grid.
        ''' </summary>
        ''' <returns></returns>
        Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid Implements IFields.Grid

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Everything is built eagerly and in a fixed order, and the order matters at the end. The
        ''' grid is created only after every Grid_Columns property has been assigned, and the tab
        ''' strip only after both tabs exist; moving either of those lines earlier would hand it
        ''' unset column properties or Nothing tabs. Because the column properties are Shared, each
        ''' call overwrites the column objects stored there, including those assigned by any earlier
        ''' Fields instance.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

            ' The title caption is the same text as GridTab's caption, so the header and the first
            ' tab read alike; change both together if the wording changes.
            HeaderPanelTitleLabel = New Controls.Labels.Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Delivery Check-In"
            }
            ' The subtitle is given only a font and a colour here; no caption is set in this
            ' constructor.
            HeaderPanelSubTitleLabel = New Controls.Labels.Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }
            ' The user line is formatted once, at construction, as the display name, a spaced
            ' hyphen, then the role, so it does not follow later changes to WFSV.CurrentUser.
            ' AutoSize is off and the text is aligned top-right within whatever size the layout
            ' gives the label.
            HeaderPanelUserInfoLabel = New Controls.Labels.Label With {
                .Caption = String.Format("{0} - {1}", WFSV.CurrentUser.DisplayName, WFSV.CurrentUser.UserRole),
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25F, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }
            ' The expanded and collapsed filter labels share caption, font and colour; the
            ' collapsed one below differs only by its vertical text orientation.
            FilterPanelExpandedFilterLabel = New Label() With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White
            }
            FilterPanelCollapsedFilterLabel = New Label() With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }
            ' The collapse and expand buttons carry the arrow captions; all four filter-panel
            ' buttons use the same height of 29.
            FilterPanelCollapseButton = New Controls.Buttons.Button() With {
                .Caption = "<<",
                .Height = 29
            }
            FilterPanelExpandButton = New Controls.Buttons.Button() With {
                .Caption = ">>",
                .Height = 29
            }
            ' Under the WinForms access-key convention, the ampersand in the Filter and Clear
            ' captions marks F and L respectively, so the two letters need to stay distinct.
            FilterPanelFilterButton = New Controls.Buttons.Button() With {
                .Caption = "&Filter",
                .Height = 29
            }
            FilterPanelClearButton = New Controls.Buttons.Button() With {
                .Caption = "C&lear",
                .Height = 29
            }
            ' The validation label starts with no caption text; the three-argument Color.FromArgb
            ' overload takes red, green and blue and leaves alpha fully opaque.
            Filter_ValidationLabel = New Label() With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True, False),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

            'Don't allow these to be designed
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromLayout
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromLayout
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromLayout

            'Grid Tab
            GridTab = New Tab() With {
                .Name = "Grid",
                .Caption = "Delivery Check-In"
            }
            ' Both tabs are placed in the Stock security group, the same string passed for every
            ' visible grid column and for the grid itself; a different string on any one of them
            ' puts that item under another group.
            With GridTab.ControlPermissions
                .SecurityGroup = "Stock"
            End With

            'Check-In Sheet Tab
            CheckInSheetTab = New Tab() With {
                .Name = "CheckInSheet",
                .Caption = "Delivery Check-In Sheet"
            }
            With CheckInSheetTab.ControlPermissions
                .SecurityGroup = "Stock"
            End With

            'SupplierIDFilterComboBox
            SupplierIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "SupplierIDFilterComboBox", .IsFilter = True, .Height = 23}
            ' Each filter input is flagged IsFilter and, like its caption label, is kept out of
            ' layout design; the Name strings match the property names.
            SupplierIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromLayout
            SupplierIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Supplier:"}
            SupplierIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromLayout

            'PurchaseOrderNoFilterTextBox
            PurchaseOrderNoFilterTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "PurchaseOrderNoFilterTextBox", .IsFilter = True, .Height = 23, .FormatString = "d0", .MinValue = -2000000000D, .MaxValue = 2000000000D}
            ' The PO number box created above is typed Integer, with bounds of minus and plus
            ' 2,000,000,000 written as Decimal literals. Both bounds fit inside Int32's range of
            ' about plus or minus 2,147,483,647, so any value they allow converts to Integer. The
            ' d0 format prints a whole number with no padding; for example, 4512 shows as 4512.
            PurchaseOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromLayout
            PurchaseOrderNoFilterTextBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "PO No:"}
            PurchaseOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromLayout

            'DeliveryDateFromFilterDatePicker
            DeliveryFromDateFilterDatePicker = New DatePicker With {.Name = "DeliveryFromDateFilterDatePicker", .IsFilter = True, .Height = 23, .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/2000"), .MaxValue = CDate("01/01/2050")}
            ' Both date filters share the same range and the day-first dd/MM/yyyy display. Each
            ' range literal passed to CDate has equal day and month numbers, so it parses to the
            ' same date whether the current culture reads dates day-first or month-first.
            DeliveryFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromLayout
            DeliveryFromDateFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "Delivery Date From:"}
            DeliveryFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromLayout

            'DeliveryDateToFilterDatePicker
            DeliveryToDateFilterDatePicker = New DatePicker With {.Name = "DeliveryToDateFilterDatePicker", .IsFilter = True, .Height = 23, .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/2000"), .MaxValue = CDate("01/01/2050")}
            ' The from and to pickers are independent controls with identical settings; only their
            ' Name strings and captions tell them apart.
            DeliveryToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromLayout
            DeliveryToDateFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "Delivery Date To:"}
            DeliveryToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromLayout

            'Grid Columns
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The hidden data columns take their names from the PurchaseOrder_List.Fields
            ' constants rather than literals, which ties each column to that list's field;
            ' IsDeliveryCheckin is a CheckBox column, and the IDs and the PO number are Numeric.
            Grid_Columns.IsDeliveryCheckin = New GridColumn(PurchaseOrder_List.Fields.ISDELIVERYCHECKIN, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PurchaseOrderID = New GridColumn(PurchaseOrder_List.Fields.PURCHASEORDERID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PurchaseOrderNo = New GridColumn(PurchaseOrder_List.Fields.PURCHASEORDERNO, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SupplierID = New GridColumn(PurchaseOrder_List.Fields.SUPPLIERID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(PurchaseOrder_List.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The line-level columns go into Grid_Columns.Child and take their names from
            ' PurchaseOrderLine_List.Fields. PurchaseOrderID, PurchaseOrderNo, SupplierID and
            ' TrafficLightID exist at both levels as separate objects bound to different lists'
            ' fields, while PurchaseOrderLineID exists only at this level.
            Grid_Columns.Child.IsDeliveryCheckIn = New GridColumn(PurchaseOrderLine_List.Fields.ISDELIVERYCHECKIN, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.PurchaseOrderID = New GridColumn(PurchaseOrderLine_List.Fields.PURCHASEORDERID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.PurchaseOrderLineID = New GridColumn(PurchaseOrderLine_List.Fields.PURCHASEORDERLINEID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.PurchaseOrderNo = New GridColumn(PurchaseOrderLine_List.Fields.PURCHASEORDERNO, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.SupplierID = New GridColumn(PurchaseOrderLine_List.Fields.SUPPLIERID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.TrafficLightID = New GridColumn(PurchaseOrderLine_List.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The visible parent columns switch to PermissionType.ReadOnly, supply a caption third
            ' and the Stock group fourteenth. PurchaseOrderNoText, SupplierName and
            ' OrderStatusName put a number in the eleventh slot (21, 100 and 25) and leave the
            ' fourth empty, whereas ScheduledDeliveryDateTime does the reverse with 140.
            Grid_Columns.PurchaseOrderNoText = New GridColumn(PurchaseOrder_List.Fields.PURCHASEORDERNOTEXT, ColumnType.Text, "PO No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 21, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Although typed Text, this column gets dd MMM yyyy HH:mm in both format slots: a
            ' two-digit day, an abbreviated month name, a four-digit year and 24-hour time. It is
            ' also centred, unlike the neighbouring text columns.
            Grid_Columns.ScheduledDeliveryDateTime = New GridColumn(PurchaseOrder_List.Fields.SCHEDULEDDELIVERYDATETIME, ColumnType.Text, "Scheduled Delivery", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
            Grid_Columns.SupplierName = New GridColumn(PurchaseOrder_List.Fields.SUPPLIERNAME, ColumnType.Text, "Supplier", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.OrderStatusName = New GridColumn(PurchaseOrder_List.Fields.ORDERSTATUSNAME, ColumnType.Text, "PO Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The visible line columns follow the parent pattern but come from
            ' PurchaseOrderLine_List.Fields and live in Grid_Columns.Child.
            Grid_Columns.Child.PurchaseOrderLineNoText = New GridColumn(PurchaseOrderLine_List.Fields.PURCHASEORDERLINENOTEXT, ColumnType.Text, "Line No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 21, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.ProductTypeName = New GridColumn(PurchaseOrderLine_List.Fields.PRODUCTTYPENAME, ColumnType.Text, "Product Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.ProductName = New GridColumn(PurchaseOrderLine_List.Fields.PRODUCTNAME, ColumnType.Text, "Product", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.ProductOptionName = New GridColumn(PurchaseOrderLine_List.Fields.PRODUCTOPTIONNAME, ColumnType.Text, "Product Option", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The quantity columns split their captions over two lines with vbCrLf, put 90 in the
            ' fourth slot and align right. Under a culture with comma grouping and a point
            ' decimal, the first format groups thousands and shows at least one integer digit and
            ' up to three decimals, so 1234.5 gives 1,234.5. The second, g3, keeps three
            ' significant digits, so 12.345 gives 12.3, while 1234.5 switches to scientific form
            ' as 1.23E+03.
            Grid_Columns.Child.ItemQty = New GridColumn(PurchaseOrderLine_List.Fields.ITEMQTY, ColumnType.Numeric, "Order" & vbCrLf & "Item Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            Grid_Columns.Child.DeliveryQty = New GridColumn(PurchaseOrderLine_List.Fields.DELIVERYQTY, ColumnType.Numeric, "Delivered" & vbCrLf & "Item Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            Grid_Columns.Child.FaultyQty = New GridColumn(PurchaseOrderLine_List.Fields.FAULTYQTY, ColumnType.Numeric, "Faulty" & vbCrLf & "Item Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            Grid_Columns.Child.RejectQty = New GridColumn(PurchaseOrderLine_List.Fields.REJECTQTY, ColumnType.Numeric, "Rejected" & vbCrLf & "Item Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            Grid_Columns.Child.NonDeliveryQty = New GridColumn(PurchaseOrderLine_List.Fields.NONDELIVERYQTY, ColumnType.Numeric, "Non-delivery" & vbCrLf & "Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            Grid_Columns.Child.OutstandingQty = New GridColumn(PurchaseOrderLine_List.Fields.OUTSTANDINGQTY, ColumnType.Numeric, "Outstanding" & vbCrLf & "Item Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            Grid_Columns.Child.DeliveryStatusName = New GridColumn(PurchaseOrderLine_List.Fields.DELIVERYSTATUSNAME, ColumnType.Text, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two edit columns are the only Button-typed columns. Both have a literal name,
            ' the caption Delivered >>, 94 in the fourth slot, right pinning, RemovedFromLayout,
            ' and True in the seventh and eighth slots, where every other column has False. This
            ' one sits on parent rows; the next sits on line rows.
            Grid_Columns.EditPurchaseOrder_DeliveryButton = New GridColumn("GRID_EDITPURCHASEORDER_DELIVERYBUTTON", ColumnType.Button, "Delivered >>", 94, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.RemovedFromLayout, True, True, False, False, Nothing, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.EditPurchaseOrderLine_DeliveryButton = New GridColumn("GRID_EDITPURCHASEORDERLINE_DELIVERYBUTTON", ColumnType.Button, "Delivered >>", 94, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.RemovedFromLayout, True, True, False, False, Nothing, Nothing, Nothing, "Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The grid receives the Grid_Columns type rather than column instances, which is why
            ' every Shared column property is assigned above first. Its arguments name
            ' PurchaseOrder_List's PURCHASEORDERID first and again beside PurchaseOrderLine_List's
            ' PURCHASEORDERID, with the line list's PURCHASEORDERLINEID before them. These match
            ' the hidden ID columns defined at both levels; removing those columns would leave the
            ' grid naming fields that no defined column carries.
            Grid = New Grid("Grid", GetType(Grid_Columns), PurchaseOrder_List.Fields.PURCHASEORDERID, PermissionType.RemovedFromLayout, False, True, True, True, False, False, "Stock", False, PurchaseOrderLine_List.Fields.PURCHASEORDERLINEID, PurchaseOrder_List.Fields.PURCHASEORDERID, PurchaseOrderLine_List.Fields.PURCHASEORDERID, False, False)

            ' The list order puts the grid tab first and the check-in sheet second; the string
            ' Grid matches GridTab.Name, not its caption, so keep the two in step if that tab is
            ' renamed.
            Tabs = New TabStrip(New List(Of Tab)({GridTab, CheckInSheetTab}), "Grid")
            ' Runs last, once the tab strip and both tabs exist, and is the only place the stored
            ' configuration is used.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub
#End Region

#Region "Grid Columns"

        ''' <summary>
        ''' A Friend holder for the column definitions whose members are all Shared, so no instance
        ''' is needed and values are read and written through the type name, as the constructor
        ''' does. Parent-row columns sit directly here, and line-row columns sit in the nested Child
        ''' structure.
        ''' </summary>
        Friend Structure Grid_Columns

            ''' <summary>
            ''' The six COLUMN_-prefixed members are the hidden bookkeeping columns with literal
            ''' names, unlike the field-named data columns that follow.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' This member is spelled Checkin, while its Child counterpart is spelled CheckIn; VB
            ''' ignores case, but they are still distinct properties in different structures.
            ''' </summary>
            Public Shared Property IsDeliveryCheckin As GridColumn
            Public Shared Property PurchaseOrderID As GridColumn
            Public Shared Property PurchaseOrderNo As GridColumn
            Public Shared Property SupplierID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            ''' <summary>
            ''' From here on, the parent members are the visible read-only columns and the edit
            ''' button.
            ''' </summary>
            Public Shared Property PurchaseOrderNoText As GridColumn
            Public Shared Property ScheduledDeliveryDateTime As GridColumn
            Public Shared Property SupplierName As GridColumn
            Public Shared Property OrderStatusName As GridColumn
            Public Shared Property EditPurchaseOrder_DeliveryButton As GridColumn

            ''' <summary>
            ''' Nested inside Grid_Columns, so the single type passed to the grid contains both the
            ''' parent and the line definitions.
            ''' </summary>
            Public Structure Child
                Public Shared Property IsDeliveryCheckIn As GridColumn
                Public Shared Property PurchaseOrderID As GridColumn
                Public Shared Property PurchaseOrderLineID As GridColumn
                Public Shared Property PurchaseOrderNo As GridColumn
                Public Shared Property SupplierID As GridColumn
                Public Shared Property TrafficLightID As GridColumn
                Public Shared Property PurchaseOrderLineNoText As GridColumn
                Public Shared Property ProductTypeName As GridColumn
                Public Shared Property ProductName As GridColumn
                Public Shared Property ProductOptionName As GridColumn
                ''' <summary>
                ''' Six quantity columns share the same two format strings and the two-line caption
                ''' style.
                ''' </summary>
                Public Shared Property ItemQty As GridColumn
                Public Shared Property DeliveryQty As GridColumn
                Public Shared Property FaultyQty As GridColumn
                Public Shared Property RejectQty As GridColumn
                Public Shared Property NonDeliveryQty As GridColumn
                Public Shared Property OutstandingQty As GridColumn
                Public Shared Property DeliveryStatusName As GridColumn
                ''' <summary>
                ''' The line-level edit button, a column object separate from the parent's
                ''' EditPurchaseOrder_DeliveryButton despite the identical caption.
                ''' </summary>
                Public Shared Property EditPurchaseOrderLine_DeliveryButton As GridColumn
            End Structure

        End Structure

#End Region

    End Class

End Namespace
