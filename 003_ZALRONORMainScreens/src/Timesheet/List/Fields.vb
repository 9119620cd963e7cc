' Builds and holds the controls of the timesheet list screen: header labels, a collapsible filter
' panel with team member, client, job, item type and date range filters, a grid tab with save and
' cancel buttons, and a report tab. All the building happens in the constructor, and the
' properties themselves carry no logic. Grid columns are written into the shared properties of
' Grid_Columns before the Grid is created and given that type as its accessor. The tab strip is
' built last from the two tabs. The Configuration passed in is kept only to wire custom key
' handlers onto that strip.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Reports.Timesheet.Excel
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Tabs

Namespace Timesheet.List

	''' <summary>
	''' Most controls are exposed through IFields so shared screen code can lay out and drive them.
	''' The filter combo boxes, date pickers, their labels and the Grid are public members of this
	''' class only, so code that needs them must hold a Fields reference rather than an IFields one.
	''' </summary>
	Public Class Fields
		Implements IFields

		''' <summary>
		''' Set once in the constructor. It is read only by the UseCustomKeyHandlers call at the end
		''' of the constructor.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#Region " Main Form Fields "

		Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label _
			Implements IFields.HeaderPanelTitleLabel

		Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label _
			Implements IFields.HeaderPanelSubTitleLabel

		Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label _
			Implements IFields.HeaderPanelUserInfoLabel

		Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button _
			Implements IFields.FilterPanelClearButton

		Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button _
			Implements IFields.FilterPanelFilterButton

		Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label _
			Implements IFields.FilterPanelExpandedFilterLabel

		Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label _
			Implements IFields.FilterPanelCollapsedFilterLabel

		Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button _
			Implements IFields.FilterPanelCollapseButton

		Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button _
			Implements IFields.FilterPanelExpandButton

		Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label _
			Implements IFields.Filter_ValidationLabel

		''' <summary>
		''' The default is set by the property initializer, which runs before the constructor body.
		''' Because the property is nullable, callers may also clear it to Nothing.
		''' </summary>
		Public Property AppScreenID As Integer? = 2371 Implements IFields.AppScreenID

		Public Property Tabs As TabStrip Implements IFields.Tabs

		Public Property GridTab As Tab Implements IFields.GridTab

		Public Property ReportTab As Tab Implements IFields.ReportTab

		Public Property GridSaveButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.GridSaveButton

		Public Property GridCancelButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.GridCancelButton

		Public Property Report_TabReport As Report Implements IFields.Report_TabReport

		''' <summary>
		''' Each filter control below is paired with a separate caption label. The constructor gives
		''' every one of these controls, and every label, the Editable design permission.
		''' </summary>
		Public Property TeamMemberUIDFilterComboBox As ComboBox

		Public Property TeamMemberUIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

		Public Property ClientIDFilterComboBox As ComboBox

		Public Property ClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

		Public Property JobIDFilterComboBox As ComboBox

		Public Property JobIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

		Public Property ItemTypeIDFilterComboBox As ComboBox

		Public Property ItemTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

		Public Property DateFromFilterDatePicker As DatePicker

		Public Property DateFromFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label

		Public Property DateToFilterDatePicker As DatePicker

		Public Property DateToFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label

		''' <summary>
		''' Order matters in this constructor. The grid columns must be assigned before the Grid is
		''' created, because the Grid receives Grid_Columns as its accessor. The two tabs must exist
		''' before the TabStrip is built from them. The key handlers are attached only after the
		''' strip exists.
		''' </summary>
		Public Sub New(configuration As Configuration)

			_cfg = configuration

			HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(styleSize:=14),
				.ForeColor = Color.White,
				.Caption = "Timesheets"}

			HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(styleSize:=12),
				.ForeColor = Color.Yellow}

			' The caption is built once from the current user's display name and role, joined by "
			' - ". If the user changes later, this label keeps the old text until it is rebuilt.
			' AutoSize is off, so the layout must give the label a width for the top-right
			' alignment to take effect.
			HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
				.Caption =
					RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " &
					RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
				.AutoSize = False,
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(styleSize:=8.25),
				.ForeColor = Color.White,
				.TextAlignment = ContentAlignment.TopRight}

			FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
				.Caption = "Filters",
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(styleSize:=14),
				.ForeColor = Color.White}

			' Uses the same caption and font as the expanded label but with vertical text, so it
			' can fit the narrow strip shown when the filter panel is collapsed.
			FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
				.Caption = "Filters",
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(styleSize:=14),
				.ForeColor = Color.White,
				.TextOrientation = Orientation.Vertical}

			' The collapse and expand buttons are a pair: "<<" hides the filter panel and ">>"
			' shows it again. All four filter-panel buttons share a height of 29, as do the grid's
			' save and cancel buttons.
			FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "<<", .Height = 29}
			FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = ">>", .Height = 29}
			' Following the usual WinForms convention, the ampersand marks the access-key letter:
			' Alt+F for Filter and Alt+L for Clear.
			FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Filter", .Height = 29}
			FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "C&lear", .Height = 29}

			' Starts with no text. It uses a small bold font in a yellow tone so that any
			' validation message set later stands out against the white filter captions.
			Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
				.Caption = "",
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(styleSize:=8, applyBold:=True),
				.ForeColor = Color.FromArgb(255, 247, 91)}

			' These three labels have no field of their own in the filter list below. They get the
			' same Editable design permission as the filter controls.
			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

			' GridTab.Name is "Grid", and the TabStrip at the end of the constructor is also given
			' "Grid". If this name changes, that argument must change with it.
			GridTab = New Tab() With {.Name = "Grid", .Caption = "Timesheets"}
			GridTab.ControlPermissions.SecurityGroup = "Timesheets"
			GridCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Cancel", .Height = 29}
			GridCancelButton.DefaultTabStop = False
			' Only Save is marked as a data action and put in the "Timesheets" security group;
			' Cancel has neither. Both buttons are left out of the default tab order, so tabbing
			' through the grid does not land on them.
			GridSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29}
			GridSaveButton.DefaultTabStop = False
			GridSaveButton.ControlPermissions.SecurityGroup = "Timesheets"

			' This tab and the grid tab share the "Timesheets" security group with the save button
			' and the grid's utility security group.
			ReportTab = New Tab() With {.Name = "Report", .Caption = "Report"}
			ReportTab.ControlPermissions.SecurityGroup = "Timesheets"

			' The Name given to each filter control matches its property name. IsFilter flags the
			' control as a filter input.
			TeamMemberUIDFilterComboBox = New ComboBox() With {.Name = "TeamMemberUIDFilterComboBox", .IsFilter = True, .Height = 23}
			TeamMemberUIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

			TeamMemberUIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Team Member:"}
			TeamMemberUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
			ClientIDFilterComboBox = New ComboBox() With {.Name = "ClientIDFilterComboBox", .IsFilter = True, .Height = 23}
			ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

			ClientIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Client:"}
			ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
			JobIDFilterComboBox = New ComboBox() With {.Name = "JobIDFilterComboBox", .IsFilter = True, .Height = 23}
			JobIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

			JobIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Job:"}
			JobIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
			ItemTypeIDFilterComboBox = New ComboBox() With {.Name = "ItemTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
			ItemTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

			ItemTypeIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Item Type:"}
			ItemTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
			' Both date pickers display dates as dd/MM/yyyy and share the same minimum and maximum
			' strings as the TimesheetDate grid column.
			DateFromFilterDatePicker = New DatePicker() With {.Name = "DateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/2000", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
			DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

			DateFromFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Date From:"}
			DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
			DateToFilterDatePicker = New DatePicker() With {.Name = "DateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/2000", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
			DateToFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

			DateToFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Date To:"}
			DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

			' The first six columns are Text columns with the Hidden permission, no caption and no
			' bounds. Their names are string literals rather than Silos field constants.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Unlike the other hidden columns, this one has a width of 21 and is pinned left. It
			' is still Hidden.
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' TimesheetID is hidden but is the field named as the Grid's primaryKeyField. Changing
			' this column's field name requires changing that argument too.
			Grid_Columns.TeamRoleID = New GridColumn(Silos.Timesheet.Fields.TEAMROLEID, ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.TimesheetID = New GridColumn(Silos.Timesheet.Fields.TIMESHEETID, ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The bounds "01/01/2000" to "01/01/2050" match the filter date pickers. The default
			' comes from RENNONOR.SysDate at the time Fields is constructed.
			Grid_Columns.TimesheetDate = New GridColumn(Silos.Timesheet.Fields.TIMESHEETDATE, ColumnType.Date, "Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Editable, False, False, True, True, Nothing, "01/01/2000", "01/01/2050", "Timesheets", ColumnSummaryType.None, Nothing, False, RENNONOR.SysDate, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd/MM/yyyy", "dd/MM/yyyy", Nothing)

			' Combo box columns take a value field and a display field from a list silo. Here
			' DBUSERID is stored and DISPLAYNAME is shown. The plain-text
			' TeamMemberUserDisplayName column further down stays hidden next to it.
			Grid_Columns.TeamMemberUID = New GridColumn(Silos.Timesheet.Fields.TEAMMEMBERUID, ColumnType.ComboBox, "Team Member", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Editable, False, False, True, True, Nothing, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.DBUser_List.Fields.DBUSERID, Silos.DBUser_List.Fields.DISPLAYNAME, Nothing, Nothing, Nothing, Nothing)

			' A 5-wide read-only separator pinned left. It follows the two pinned identifying
			' columns, date and team member, and precedes the unpinned columns.
			Grid_Columns.PostSeparator41581 = New GridColumn("PostSeparator41581", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Hidden text copy of the team member's name, kept alongside the TeamMemberUID combo
			' column.
			Grid_Columns.TeamMemberUserDisplayName = New GridColumn(Silos.Timesheet.Fields.TEAMMEMBERUSERDISPLAYNAME, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Read-only and shown with the "Team Role" caption. The 25 here sits in the same
			' argument position that holds 200 for Notes and 25 for LastUpdatedText.
			Grid_Columns.TeamRoleName = New GridColumn(Silos.Timesheet.Fields.TEAMROLENAME, ColumnType.Text, "Team Role", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Client, job and item type follow the same pattern: an editable combo column that
			' stores an ID and shows a name from its simple-list silo. Job and item type each have
			' a hidden text column that holds the name.
			Grid_Columns.ClientID = New GridColumn(Silos.Timesheet.Fields.CLIENTID, ColumnType.ComboBox, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Editable, False, False, False, True, Nothing, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.Client_SimpleList.Fields.CLIENTID, Silos.Client_SimpleList.Fields.CLIENTNAME, Nothing, Nothing, Nothing, Nothing)

			' Displays JOBFULLNAME from Job_SimpleList while storing JOBID. The hidden JobFullName
			' column that follows carries the same name as text.
			Grid_Columns.JobID = New GridColumn(Silos.Timesheet.Fields.JOBID, ColumnType.ComboBox, "Job", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Editable, False, False, False, True, Nothing, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.Job_SimpleList.Fields.JOBID, Silos.Job_SimpleList.Fields.JOBFULLNAME, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.JobFullName = New GridColumn(Silos.Timesheet.Fields.JOBFULLNAME, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Unlike the client and job columns, the tenth argument here is False.
			Grid_Columns.ItemTypeID = New GridColumn(Silos.Timesheet.Fields.ITEMTYPEID, ColumnType.ComboBox, "Item Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.ItemType.Fields.ITEMTYPEID, Silos.ItemType.Fields.ITEMTYPENAME, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.ItemTypeName = New GridColumn(Silos.Timesheet.Fields.ITEMTYPENAME, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.Notes = New GridColumn(Silos.Timesheet.Fields.NOTES, ColumnType.Text, "Notes", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Editable, False, False, False, False, 200, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Hours may range from 0 to 100000000000 and are totalled with a Sum summary. The
			' custom pattern groups thousands and keeps up to three decimals, so 1234.5 shows as
			' "1,234.5" and 0 shows as "0".
			Grid_Columns.TimesheetHours = New GridColumn(Silos.Timesheet.Fields.TIMESHEETHOURS, ColumnType.Decimal, "Hours", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Editable, False, False, False, True, Nothing, 0, 100000000000.0, "Timesheets", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

			' Cost is read-only and totalled with a Sum summary. "c2" formats values as currency
			' with two decimals in the current culture, so 12.5 shows as 12.50 with the culture's
			' currency symbol.
			Grid_Columns.LineCost = New GridColumn(Silos.Timesheet.Fields.LINECOST, ColumnType.Decimal, "Cost", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Timesheets", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

			' Read-only text column with the "Last Updated By" caption.
			Grid_Columns.LastUpdatedText = New GridColumn(Silos.Timesheet.Fields.LASTUPDATEDTEXT, ColumnType.Text, "Last Updated By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The field name "GRID_DELETEBUTTON" differs from the property name DeleteButton, so
			' code looking the column up by field name must use the literal. The column is pinned
			' right, 21 wide, and shows "X". It is the only column whose eighth argument is True.
			Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 21, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Editable, False, True, False, False, Nothing, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Created after every Grid_Columns property has been set. configName comes from
			' NameOf, so it is "Grid". The insert, delete and update flags are all False here,
			' even though several columns are Editable. isFilteredByResults is True, and no
			' initial filter or sort is given.
			Grid = New RalnoRo.WinForms.Controls.Grids.Grid(
			  configName:=NameOf(Grid) _
			, accessor:=GetType(Grid_Columns) _
			, primaryKeyField:=Silos.Timesheet.Fields.TIMESHEETID _
			, securityLevel:=RalnoRo.WinForms.Security.PermissionType.Editable _
			, allowInsert:=False _
			, allowDelete:=False _
			, allowUpdate:=False _
			, allowMultiSelectedCellEdit:=False _
			, allowDynamicColumns:=False _
			, allowOutstandingSortAndGroup:=False _
			, utilitySecurityGroup:="Timesheets" _
			, isFilteredByResults:=True _
			, initialFilter:=Nothing _
			, initialSort:=Nothing _
			, widget:=Nothing _
			, allowGridDesignMode:=False _
			, showGridDesignButtons:=False
			)

			' The tab order follows this list, grid first and report second. The "Grid" argument
			' refers to GridTab by the Name set above.
			Me.Tabs = New TabStrip(
				New List(Of Tab) From {Me.GridTab, Me.ReportTab} _
					, "Grid")

			' Must run after the TabStrip exists; this is the only place that reads _cfg.
			Me.Tabs.UseCustomKeyHandlers(_cfg)

		End Sub

#End Region

#Region " Grid Columns "

		''' <summary>
		''' Holds only Shared properties, so this structure works as a single static set of column
		''' definitions rather than per-instance data. Each Fields constructor reassigns all of
		''' them, which means a second Fields instance overwrites the columns seen by the first. For
		''' example, the TimesheetDate default becomes the SysDate taken at the most recent
		''' construction.
		''' </summary>
		Friend Structure Grid_Columns

			Public Shared Property COLUMN_ISVALID As GridColumn

			Public Shared Property COLUMN_HASCHANGED As GridColumn

			Public Shared Property COLUMN_ISDELETED As GridColumn

			Public Shared Property COLUMN_ERRORFLAG As GridColumn

			Public Shared Property COLUMN_ERRORBUTTON As GridColumn

			Public Shared Property COLUMN_ERRORTEXT As GridColumn

			Public Shared Property TeamRoleID As GridColumn

			Public Shared Property TimesheetID As GridColumn

			Public Shared Property TimesheetDate As GridColumn

			Public Shared Property TeamMemberUID As GridColumn

			Public Shared Property PostSeparator41581 As GridColumn

			Public Shared Property TeamMemberUserDisplayName As GridColumn

			Public Shared Property TeamRoleName As GridColumn

			Public Shared Property ClientID As GridColumn

			Public Shared Property JobID As GridColumn

			Public Shared Property JobFullName As GridColumn

			Public Shared Property ItemTypeID As GridColumn

			Public Shared Property ItemTypeName As GridColumn

			Public Shared Property Notes As GridColumn

			Public Shared Property TimesheetHours As GridColumn

			Public Shared Property LineCost As GridColumn

			Public Shared Property LastUpdatedText As GridColumn

			Public Shared Property DeleteButton As GridColumn
		End Structure

		''' <summary>
		''' Assigned once in the constructor, after the column definitions it depends on.
		''' </summary>
		Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

#End Region

	End Class

End Namespace
