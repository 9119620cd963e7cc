' Builds and holds every control of a stock allocation list screen: header labels, a collapsible
' filter panel with four combo-box filters and a search box, and a grid inside a single tab. The
' constructor does all the work in a fixed order. It stores the configuration and creates the
' header and filter-panel controls. It then writes every grid column into the shared properties of
' the nested Grid_Columns structure, builds the Grid from that structure's type, keyed on the
' row-ID field, wraps the tab in a TabStrip and passes the configuration to it. The public
' properties expose the finished controls, most of them through IFields. Because the column
' definitions are Shared, all instances use the same ones, and each new Fields object overwrites
' those of the last.
Option Explicit On
Option Strict On

Namespace StockAllocation_Available.List

''' <summary>
''' Plain control container: it has no methods besides the constructor, and no property is left
''' unset once the constructor returns except those whose values are given by callers later.
''' </summary>
Public Class Fields
	Implements IFields


    ''' <summary>
    ''' Kept only so the constructor can pass it to Tabs.UseCustomKeyHandlers at the end, and it is
    ''' assigned first so it is available by then; nothing else here reads it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
	''' <summary>
	''' The header and filter-panel members below are the ones required by IFields, so code that
	''' works through the interface sees exactly these instances rather than copies.
	''' </summary>
	Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
	Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
	Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
	''' <summary>
	''' All four filter-panel buttons are created with the same height of 29, so they line up in the
	''' panel whatever order they are placed in.
	''' </summary>
	Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.FilterPanelClearButton
	Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.FilterPanelFilterButton
	Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.FilterPanelExpandedFilterLabel
	Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.FilterPanelCollapsedFilterLabel
	Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.FilterPanelCollapseButton
	Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.FilterPanelExpandButton
	''' <summary>
	''' Holds text about the filter inputs; it starts with no caption and nothing in this class
	''' changes it afterwards.
	''' </summary>
	Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.Filter_ValidationLabel
	''' <summary>
	''' Nullable so the interface can represent a screen without an ID; here it is initialised to a
	''' fixed value before the constructor body runs, and any caller may overwrite it through the
	''' setter.
	''' </summary>
	Public Property AppScreenID As Integer? = 2393 Implements IFields.AppScreenID
	''' <summary>
	''' Built last in the constructor because it needs GridTab to already exist; assigning it
	''' earlier would wrap a tab reference that is still Nothing.
	''' </summary>
	Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip Implements IFields.Tabs
    ''' <summary>
    ''' Not part of IFields, so code that holds only the interface reaches this tab through Tabs
    ''' rather than directly.
    ''' </summary>
    Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab
    ''' <summary>
    ''' Each filter input below is paired with a caption label; the pairs share a naming pattern
    ''' where the label's name is the input's name plus "_Label".
    ''' </summary>
    Public Property ProductTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProductTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ProductIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProductIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property JobIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property JobIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The only free-text filter; unlike the combo boxes it is a NonMaskedTextBox, so any typed
    ''' text is accepted without an input mask.
    ''' </summary>
    Public Property DBSearchTextFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property DBSearchTextFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Built from the Grid_Columns type rather than from a list of columns, so it depends on the
    ''' shared column properties having been assigned beforehand.
    ''' </summary>
    Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

    ''' <summary>
    ''' Each call rebuilds every control from scratch and reassigns the shared Grid_Columns
    ''' properties, so constructing a second instance changes the column objects seen through
    ''' Grid_Columns by any earlier instance.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)


        ' Stored before anything else even though it is read only at the very end, which keeps the
        ' field valid for the whole constructor.
        _cfg = configuration


        ' Title text and styling are fixed here; font size 14 with the two False flags passed to
        ' StyleHelper.GetFont, in white.
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With { _
                               .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), _
                               .ForeColor = System.Drawing.Color.White, _
                               .Caption = "Stock Allocation" _
                              }
        ' Created with font and colour only; no caption is set in this class, so it shows nothing
        ' until other code assigns one.
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With { _
                                  .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), _
                                 .ForeColor = System.Drawing.Color.Yellow _
                                 }
        ' The caption is read from the current user once, at construction, as the display name, a
        ' space-hyphen-space separator and the role, so a user A with role B reads "A - B". If the
        ' current user changes later, this label keeps the old text unless something else resets
        ' it.
        HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label() With { _
                                                .Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, _
                                                .AutoSize = False, _
                                                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False), _
                                                .ForeColor = System.Drawing.Color.White, _
                                                .TextAlignment = System.Drawing.ContentAlignment.TopRight _
                                                }
        ' The expanded and collapsed labels carry the same "Filters" caption; only the collapsed
        ' one is rotated, so it can sit in a narrow strip when the panel is folded away.
        FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White}
        FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .TextOrientation = System.Windows.Forms.Orientation.Vertical}
        ' The collapse and expand buttons are a pair with opposite arrow captions; which one is
        ' visible is decided by whatever code handles the panel state, not here.
        FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = ">>", .Height = 29}
        ' The Filter and Clear buttons are the panel's action buttons and share the same height as
        ' the collapse pair.
        FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "C&lear", .Height = 29}
        ' Bold 8-point text; the three-argument FromArgb takes red, green and blue components and
        ' gives a fully opaque colour.
        Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)}

        ' The three decorative filter-panel labels get the same DesignPermissionType of None that
        ' every filter input and filter caption below also receives, so all filter-panel parts are
        ' treated alike by the permission settings.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None


        ' The name "Grid" given here is the same string passed as the second argument when the
        ' TabStrip is built, which ties the strip's argument to this tab; renaming one without the
        ' other would break that match.
        GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {.Name = "Grid", .Caption = "Stock Allocation"}
        ' The security group string equals the text passed into every visible grid column and into
        ' the Grid itself, so these values stay consistent only if they are changed together.
        GridTab.ControlPermissions.SecurityGroup = "Stock Allocation"
        ' This is the only input marked IsRequired, and its label is the only one whose caption
        ' ends in an asterisk, so the visual marker and the flag agree; keep both in step if the
        ' requirement changes.
        ProductTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ProductTypeIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
        ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        ' Filter captions are white, matching the panel's other labels, and each one receives a
        ' DesignPermissionType of None right after it is created.
        ProductTypeIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.ForeColor = System.Drawing.Color.White, .Caption = "Product Type: *"}
        ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        ' The product, client and job combo boxes differ from the product-type one only in name,
        ' caption and having no IsRequired flag.
        ProductIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ProductIDFilterComboBox", .IsFilter = True, .Height = 23}
        ProductIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        ProductIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.ForeColor = System.Drawing.Color.White, .Caption = "Product:"}
        ProductIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        ClientIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ClientIDFilterComboBox", .IsFilter = True, .Height = 23}
        ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        ClientIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.ForeColor = System.Drawing.Color.White, .Caption = "Client:"}
        ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        JobIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "JobIDFilterComboBox", .IsFilter = True, .Height = 23}
        JobIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        JobIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.ForeColor = System.Drawing.Color.White, .Caption = "Job:"}
        JobIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        ' Marked IsFilter like the combo boxes and given the same height of 23, so all five filter
        ' inputs share one height.
        DBSearchTextFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
        DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        DBSearchTextFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.ForeColor = System.Drawing.Color.White, .Caption = "Search:"}
        DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

        ' The six COLUMN_ columns carry only a name and Text type, and all of them use
        ' PermissionType.Hidden. They are defined before the data columns, and every assignment
        ' runs before the Grid is built from the Grid_Columns type.
        Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Unlike its neighbours, the error-button column has a numeric value in the fourth
        ' argument and is pinned to the left edge, so it stays fixed in place beside the other
        ' left-pinned columns.
        Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The ID columns take their names from the data-layer Fields constants, so they bind to
        ' the same field names the data source uses; all are Numeric and Hidden, so they carry
        ' data without being shown.
        Grid_Columns.ClientID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.StockAllocation_Available_List.Fields.CLIENTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.JobID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.StockAllocation_Available_List.Fields.JOBID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.StockAllocation_Available_List.Fields.PRODUCTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductTypeID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.StockAllocation_Available_List.Fields.PRODUCTTYPEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The row-ID column is named from the same ROWID constant the Grid receives as its key
        ' below, so the key refers to a column that exists in the structure.
        Grid_Columns.RowID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.StockAllocation_Available_List.Fields.ROWID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' First visible data column: view-only, pinned left and headed "PO Line No", so it stays
        ' in view with the error button while the rest scroll.
        Grid_Columns.PurchaseOrderLineNoText = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.StockAllocation_Available_List.Fields.PURCHASEORDERLINENOTEXT, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "PO Line No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, 21, Nothing, Nothing, "Stock Allocation", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A Separator-type column pinned left after the PO line column, which puts it on the edge
        ' of the pinned block; its numeric fourth argument is the only value set besides name,
        ' type, pin and permission.
        Grid_Columns.PostSeparator42511 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator42511", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The product columns that follow are ordinary view-only text columns, each with its own
        ' heading and a value in the eleventh argument.
        Grid_Columns.ProductTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.StockAllocation_Available_List.Fields.PRODUCTTYPENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Product Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, 25, Nothing, Nothing, "Stock Allocation", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.StockAllocation_Available_List.Fields.PRODUCTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Product", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing, "Stock Allocation", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The PRODUCTCODE data field is shown under the heading "Supplier Code"; the heading text
        ' and the bound field name come from separate arguments.
        Grid_Columns.ProductCode = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.StockAllocation_Available_List.Fields.PRODUCTCODE, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Supplier Code", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing, "Stock Allocation", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductOptionName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.StockAllocation_Available_List.Fields.PRODUCTOPTIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Product Option", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, 100, Nothing, Nothing, "Stock Allocation", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A second separator, not pinned, that divides the product columns from the job and client
        ' columns that follow.
        Grid_Columns.PostSeparator42507 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator42507", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Right-aligned numeric column given both a custom pattern of hashes and the standard "d0"
        ' pattern; under the hash pattern 12345 renders as "12345", with no group separators.
        Grid_Columns.JobNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.StockAllocation_Available_List.Fields.JOBNO, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, "Job No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Allocation", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
        Grid_Columns.ClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.StockAllocation_Available_List.Fields.CLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, 100, Nothing, Nothing, "Stock Allocation", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Declared as a Text column but given the "dd MMM yyyy" pattern twice, which gives a
        ' two-digit day, an abbreviated month name and a four-digit year, centred in the cell.
        Grid_Columns.StartDate = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.StockAllocation_Available_List.Fields.STARTDATE, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Start Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Allocation", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        ' The header joins two words with vbCrLf, so it shows on two lines. The custom pattern
        ' groups thousands and keeps up to three decimals, so 1234.5 renders as "1,234.5" and 0 as
        ' "0". The standard "g3" pattern is passed alongside it.
        Grid_Columns.AllocatedQty = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.StockAllocation_Available_List.Fields.ALLOCATEDQTY, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, "Allocated" & vbCrLf & "Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Allocation", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        ' The only Button column and the only one pinned to the right. Its name is a literal
        ' string rather than a data-layer constant, because it shows an action rather than a data
        ' field. It is also the only column with True in the two boolean arguments after the
        ' permission.
        Grid_Columns.EditStockAllocation_TransferButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_EDITSTOCKALLOCATION_TRANSFERBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "Re-allocate", 87, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.None, True, True, False, False, Nothing, Nothing, Nothing, "Stock Allocation", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Takes the structure's type rather than its values, so it must run after every
        ' Grid_Columns assignment above; ROWID is the same field used to name the RowID column.
        Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), ZALRONOR.Common.DAL.Silos.StockAllocation_Available_List.Fields.ROWID, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, False, False, "Stock Allocation", False, Nothing, Nothing, Nothing, False, False)
		' Wraps the single GridTab in a one-element list; the trailing "Grid" string matches
		' GridTab.Name.
		Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Tabs.Tab)( _
												New RalnoRo.WinForms.Layout.Tabs.Tab() { _
													GridTab _
												}), "Grid")

        ' Called only after Tabs exists and with the configuration stored at the start of the
        ' constructor; this is the only use of _cfg in the class.
        Tabs.UseCustomKeyHandlers(_cfg)
	End Sub


    ''' <summary>
    ''' Acts as a column catalogue rather than a value: every member is Shared, so nothing here is
    ''' stored per instance of the structure or of Fields. Its Friend scope keeps it inside this
    ''' assembly while the Grid reads it through its type.
    ''' </summary>
    Friend Structure Grid_Columns

        ''' <summary>
        ''' The six COLUMN_ members mirror the hidden columns built first in the constructor, in the
        ''' same order.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' The ID members are bound to data-layer field names and set Hidden, so changing their
        ''' PermissionType here would expose raw IDs in the grid.
        ''' </summary>
        Public Shared Property ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property JobID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property RowID As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' The members from here down follow the left-to-right order in which the visible and
        ''' separator columns are created in the constructor.
        ''' </summary>
        Public Shared Property PurchaseOrderLineNoText As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PostSeparator42511 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductCode As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductOptionName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PostSeparator42507 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property JobNo As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property StartDate As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AllocatedQty As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property EditStockAllocation_TransferButton As RalnoRo.WinForms.Controls.Grids.GridColumn
    End Structure


End Class

End Namespace
