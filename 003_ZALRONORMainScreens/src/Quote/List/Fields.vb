' Builds, in one constructor, every control the quote list screen exposes: header and filter-panel
' labels and buttons, labelled filter inputs, an add button, a two-tab strip and a grid. The
' constructor stores the configuration first and creates the plain controls. It then fills the
' shared column definitions in the nested Grid_Columns structure, builds the Grid from that
' structure's type, and finally builds the tab strip and attaches key handlers using the stored
' configuration. The column properties are Shared, so every instance of this class writes to, and
' reads from, one common set of column definitions.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.Reports.Quote.Excel
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace Quote.List

	''' <summary>
	''' Only the header and filter-panel properties implement IFields. Everything else is reachable
	''' only through this concrete type, so code that holds an IFields reference cannot see the
	''' filters, tabs or grid.
	''' </summary>
	Public Class Fields
		Implements IFields

		''' <summary>
		''' The order of steps matters. _cfg must be set before the last line uses it, Grid_Columns
		''' must be filled before the Grid is given its type, and both tabs must exist before the
		''' TabStrip is built from them.
		''' </summary>
		Sub New(ByVal configuration As Configuration)
			' Stored first because the TabStrip key handlers at the end of the constructor are
			' given this value.
			_cfg = configuration

			' The title gets a fixed caption, while the subtitle below is created without one, so
			' it shows nothing until something assigns its Caption.
			HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White, .Caption = "Quotes"}
			HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Drawing.Color.Yellow}
			' The caption is built once here from the current user's DisplayName and UserRole
			' joined by " - ", giving text like "DisplayName - UserRole". It does not follow later
			' changes to the current user. AutoSize is off so the label keeps the width it is
			' given and can align its text to the top-right.
			HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Drawing.Color.White, .TextAlignment = ContentAlignment.TopRight}

			' The expanded and collapsed filter panels each get their own "Filters" label, and the
			' collapsed one is rotated to vertical text.
			FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White}
			FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White, .TextOrientation = Orientation.Vertical}

			FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
			FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}

			' The & before a letter is the usual WinForms mnemonic marker, so "&Filter" and
			' "C&lear" get F and L as access keys.
			FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
			FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

			' The validation label starts with an empty caption and uses a small bold font in a
			' yellow tone to stand out on the panel.
			Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Drawing.Color.FromArgb(255, 247, 91)}

			' These three labels get DesignPermissionType None, but the header labels and panel
			' buttons keep whatever default the control library gives them.
			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

			' Fields
			GridTab = New Tab With {.Name = "Grid", .Caption = "Quotes"}
			' Both tabs and the add button carry the "Quotes" security group, the same group used
			' by the grid and its visible columns.
			GridTab.ControlPermissions.SecurityGroup = "Quotes"
			ReportTab = New Tab With {.Name = "Report", .Caption = "Report"}
			ReportTab.ControlPermissions.SecurityGroup = "Quotes"

			' Unlike the other buttons, IsDataAction is set to True here.
			AddQuoteButton = New Button With {.Caption = "&Add Quote", .Name = "AddQuote", .Height = 29, .IsDataAction = True}
			AddQuoteButton.ControlPermissions.SecurityGroup = "Quotes"

			' Each filter follows the same pattern: a named input with IsFilter True and height
			' 23, plus a white caption label. Both the input and its label get
			' DesignPermissionType None. A new filter should copy all four lines.
			ClientIDFilterComboBox = New ComboBox With {.Name = "ClientIDFilterComboBox", .IsFilter = True, .Height = 23}
			ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
			ClientIDFilterComboBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Client:"}
			ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

			' Typed as Integer, with FormatString "d0" so values show as plain digits with no
			' separators or decimals. The bounds of plus or minus 2,000,000,000 sit inside the
			' Int32 range of about plus or minus 2,147,483,647.
			QuoteNoFilterTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "QuoteNoFilterTextBox", .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000, .IsFilter = True, .Height = 23}
			QuoteNoFilterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
			QuoteNoFilterTextBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Quote No:"}
			QuoteNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

			QuoteByUIDFilterComboBox = New ComboBox With {.Name = "QuoteByUIDFilterComboBox", .IsFilter = True, .Height = 23}
			QuoteByUIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
			QuoteByUIDFilterComboBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Quote By:"}
			QuoteByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

			QuoteStatusIDFilterComboBox = New ComboBox With {.Name = "QuoteStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
			QuoteStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
			QuoteStatusIDFilterComboBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Quote Status:"}
			QuoteStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

			ManufacturerIDFilterComboBox = New ComboBox With {.Name = "ManufacturerIDFilterComboBox", .IsFilter = True, .Height = 23}
			ManufacturerIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
			ManufacturerIDFilterComboBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Manufacturer:"}
			ManufacturerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

			VehicleModelIDFilterComboBox = New ComboBox With {.Name = "VehicleModelIDFilterComboBox", .IsFilter = True, .Height = 23}
			VehicleModelIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
			VehicleModelIDFilterComboBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Vehicle Model:"}
			VehicleModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

			' Uses the same wide numeric bounds as the quote number, so no year-specific range is
			' applied to this input.
			ProductionYearFilterTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "ProductionYearFilterTextBox", .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000, .IsFilter = True, .Height = 23}
			ProductionYearFilterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
			ProductionYearFilterTextBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Production Year:"}
			ProductionYearFilterTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

			CabTypeIDFilterComboBox = New ComboBox With {.Name = "CabTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
			CabTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
			CabTypeIDFilterComboBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Cab Type:"}
			CabTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

			BuildTypeIDFilterComboBox = New ComboBox With {.Name = "BuildTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
			BuildTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
			BuildTypeIDFilterComboBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Build Type:"}
			BuildTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

			EndClientIDFilterComboBox = New ComboBox With {.Name = "EndClientIDFilterComboBox", .IsFilter = True, .Height = 23}
			EndClientIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
			EndClientIDFilterComboBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "End User:"}
			EndClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

			' Entry uses day-first "dd/MM/yyyy", and the bounds run from 1 January 2000 to 1
			' January 2050. Those bound strings read the same whether the day or the month comes
			' first.
			QuoteDateFromFilterDatePicker = New DateTimePickers.DatePicker With {.Name = "QuoteDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/2000", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
			QuoteDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
			QuoteDateFromFilterDatePicker_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Quote Date From:"}
			QuoteDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

			' The To picker is configured the same way as the From picker and is a separate
			' control, with nothing here linking the two values.
			QuoteDateToFilterDatePicker = New DateTimePickers.DatePicker With {.Name = "QuoteDateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/2000", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
			QuoteDateToFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
			QuoteDateToFilterDatePicker_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Quote Date To:"}
			QuoteDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

			' GridColumn is built from positional arguments. The first is the column key, then the
			' ColumnType, the header text, the width, the pinned position and the permission type.
			' Hidden bookkeeping columns pass Nothing for header and width.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The one bookkeeping column with a width (21) and a pin, to the left, but its
			' permission type is still Hidden like the others.
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The ID columns are keyed by the Quote_List field-name constants rather than
			' literals, so they match the data source's column names. They stay hidden, carrying
			' keys for the filters and the row identity.
			Grid_Columns.BuildTypeID = New GridColumn(Common.DAL.Silos.Quote_List.Fields.BUILDTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.CabTypeID = New GridColumn(Common.DAL.Silos.Quote_List.Fields.CABTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ClientID = New GridColumn(Common.DAL.Silos.Quote_List.Fields.CLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.EndClientID = New GridColumn(Common.DAL.Silos.Quote_List.Fields.ENDCLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The only CheckBox-typed column in the set, and it is still hidden.
			Grid_Columns.IsActive = New GridColumn(Common.DAL.Silos.Quote_List.Fields.ISACTIVE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ManufacturerID = New GridColumn(Common.DAL.Silos.Quote_List.Fields.MANUFACTURERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ProductionYear = New GridColumn(Common.DAL.Silos.Quote_List.Fields.PRODUCTIONYEAR, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.QuoteByUID = New GridColumn(Common.DAL.Silos.Quote_List.Fields.QUOTEBYUID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.QuoteID = New GridColumn(Common.DAL.Silos.Quote_List.Fields.QUOTEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.QuoteStatusID = New GridColumn(Common.DAL.Silos.Quote_List.Fields.QUOTESTATUSID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TrafficLightID = New GridColumn(Common.DAL.Silos.Quote_List.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.VehicleModelID = New GridColumn(Common.DAL.Silos.Quote_List.Fields.VEHICLEMODELID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' vbCrLf splits the header over two lines ("Quote" / "No"). The column is read-only
			' and right-aligned for numbers, and the two trailing format arguments differ here
			' ("#################" and "d0"), unlike VersionNo's matching pair.
			Grid_Columns.QuoteNo = New GridColumn(Common.DAL.Silos.Quote_List.Fields.QUOTENO, ColumnType.Numeric, "Quote" & vbCrLf & "No", 60, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Quotes", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
			' "n0" adds group separators and no decimals, so a value of 1234 shows as "1,234"
			' under a culture that uses commas, while QuoteNo's "d0" would show "1234".
			Grid_Columns.VersionNo = New GridColumn(Common.DAL.Silos.Quote_List.Fields.VERSIONNO, ColumnType.Numeric, "Version" & vbCrLf & "No", 60, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Quotes", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			Grid_Columns.ClientName = New GridColumn(Common.DAL.Silos.Quote_List.Fields.CLIENTNAME, ColumnType.Text, "Client", Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Quotes", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ClientContactName = New GridColumn(Common.DAL.Silos.Quote_List.Fields.CLIENTCONTACTNAME, ColumnType.Text, "Client Contact", Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 101, Nothing, Nothing, "Quotes", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' "c2" is the .NET currency format with two decimals, so 1234.5 shows as 1,234.50 with
			' the current culture's currency symbol and separators.
			Grid_Columns.TotalExcVAT = New GridColumn(Common.DAL.Silos.Quote_List.Fields.TOTALEXCVAT, ColumnType.Numeric, "Total" & vbCrLf & "Exc VAT", 90, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Quotes", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
			Grid_Columns.QuoteByUserDisplayName = New GridColumn(Common.DAL.Silos.Quote_List.Fields.QUOTEBYUSERDISPLAYNAME, ColumnType.Text, "Quote By", Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Quotes", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Typed as Text yet given the "dd MMM yyyy" pattern: two-digit day, abbreviated month
			' name, four-digit year, centred in a 90-wide column.
			Grid_Columns.QuoteDate = New GridColumn(Common.DAL.Silos.Quote_List.Fields.QUOTEDATE, ColumnType.Text, "Quote Date", 90, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Quotes", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
			Grid_Columns.QuoteStatusName = New GridColumn(Common.DAL.Silos.Quote_List.Fields.QUOTESTATUSNAME, ColumnType.Text, "Quote Status", Nothing, PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Quotes", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The only Button column, keyed by a literal rather than a field constant, captioned
			' ">>", 28 wide and pinned right so it stays visible while scrolling. Its seventh
			' argument is True where every other column passes False.
			Grid_Columns.EditQuoteButton = New GridColumn("GRID_EDITQUOTEBUTTON", ColumnType.Button, ">>", 28, PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.None, True, False, False, False, Nothing, Nothing, Nothing, "Quotes", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The grid receives GetType(Grid_Columns) instead of a list of columns, so the Shared
			' properties assigned above must already be set at this point. QUOTEID is passed as
			' the field that identifies each row.
			Grid = New Grid("Grid", GetType(Grid_Columns), Common.DAL.Silos.Quote_List.Fields.QUOTEID, RalnoRo.WinForms.Security.PermissionType.None, False, False, True, False, True, False, "Quotes", False, Nothing, Nothing, Nothing, False, False)

			' The default-tab argument "Grid" must match GridTab's Name. If that name is changed,
			' this string has to change with it.
			Tabs = New TabStrip(New List(Of Tab) From {GridTab, ReportTab}, "Grid") ' First tab is the default tab

			' Needs both the stored configuration and the finished TabStrip, which is why it is
			' the last step of the constructor.
			Tabs.UseCustomKeyHandlers(_cfg)

		End Sub

		''' <summary>
		''' Set only in the constructor, and ReadOnly keeps it from being replaced afterwards.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Works as a registry of column definitions, one Shared property per column, read by the
		''' Grid through its type. Because the properties are Shared, building a second Fields
		''' instance overwrites the columns for every holder of the first. Friend limits access to
		''' this assembly.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn
			Public Shared Property BuildTypeID As GridColumn
			Public Shared Property CabTypeID As GridColumn
			Public Shared Property ClientID As GridColumn
			Public Shared Property EndClientID As GridColumn
			Public Shared Property IsActive As GridColumn
			Public Shared Property ManufacturerID As GridColumn
			Public Shared Property ProductionYear As GridColumn
			Public Shared Property QuoteByUID As GridColumn
			Public Shared Property QuoteID As GridColumn
			Public Shared Property QuoteStatusID As GridColumn
			Public Shared Property TrafficLightID As GridColumn
			Public Shared Property VehicleModelID As GridColumn
			Public Shared Property QuoteNo As GridColumn
			Public Shared Property VersionNo As GridColumn
			Public Shared Property ClientName As GridColumn
			Public Shared Property ClientContactName As GridColumn
			Public Shared Property TotalExcVAT As GridColumn
			Public Shared Property QuoteByUserDisplayName As GridColumn
			Public Shared Property QuoteDate As GridColumn
			Public Shared Property QuoteStatusName As GridColumn
			Public Shared Property EditQuoteButton As GridColumn
		End Structure

#Region "Screen Specific"
		''' <summary>
		''' Defaults to a fixed screen number that the constructor does not change. Being Nullable,
		''' it can be set to Nothing.
		''' </summary>
		Public Property AppScreenID As Integer? = 857
#End Region

#Region "Fields"

		''' <summary>
		''' The properties from here through Filter_ValidationLabel implement IFields. Each one is
		''' assigned in the constructor, so none is Nothing once construction finishes.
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
		Public Property Filter_ValidationLabel As Label Implements IFields.Filter_ValidationLabel

		''' <summary>
		''' From here on, the properties belong to this class only and are not part of IFields.
		''' </summary>
		Public Property Tabs As TabStrip
		Public Property GridTab As Tab
		Public Property ReportTab As Tab
		''' <summary>
		''' The constructor never assigns this property, so it stays Nothing on a freshly built
		''' instance.
		''' </summary>
		Public Property Report_TabReport As Report
		Public Property AddQuoteButton As Button
		Public Property ClientIDFilterComboBox As ComboBox
		Public Property ClientIDFilterComboBox_Label As Label
		''' <summary>
		''' Its generic Integer type matches the Integer bounds given in the constructor, and
		''' ProductionYearFilterTextBox uses the same type.
		''' </summary>
		Public Property QuoteNoFilterTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)
		Public Property QuoteNoFilterTextBox_Label As Label
		Public Property QuoteByUIDFilterComboBox As ComboBox
		Public Property QuoteByUIDFilterComboBox_Label As Label
		Public Property QuoteStatusIDFilterComboBox As ComboBox
		Public Property QuoteStatusIDFilterComboBox_Label As Label
		Public Property ManufacturerIDFilterComboBox As ComboBox
		Public Property ManufacturerIDFilterComboBox_Label As Label
		Public Property VehicleModelIDFilterComboBox As ComboBox
		Public Property VehicleModelIDFilterComboBox_Label As Label
		Public Property ProductionYearFilterTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)
		Public Property ProductionYearFilterTextBox_Label As Label
		Public Property CabTypeIDFilterComboBox As ComboBox
		Public Property CabTypeIDFilterComboBox_Label As Label
		Public Property BuildTypeIDFilterComboBox As ComboBox
		Public Property BuildTypeIDFilterComboBox_Label As Label
		Public Property EndClientIDFilterComboBox As ComboBox
		Public Property EndClientIDFilterComboBox_Label As Label
		''' <summary>
		''' The From and To pickers share the same format and date range, set in the constructor.
		''' </summary>
		Public Property QuoteDateFromFilterDatePicker As DateTimePickers.DatePicker
		Public Property QuoteDateFromFilterDatePicker_Label As Label
		Public Property QuoteDateToFilterDatePicker As DateTimePickers.DatePicker
		Public Property QuoteDateToFilterDatePicker_Label As Label
		''' <summary>
		''' Created after every Grid_Columns entry is filled, and its columns come from that shared
		''' structure rather than from this instance.
		''' </summary>
		Public Property Grid As Grid

#End Region

	End Class

End Namespace
