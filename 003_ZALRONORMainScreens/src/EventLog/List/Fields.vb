Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition


Namespace EventLog.List
''' <summary>
''' Builds, in its constructor, every control and grid column definition for an event log list
''' screen: header labels, filter panel buttons and labels, seven filter inputs each paired with a
''' white caption label, a grid and a tab strip holding a single tab. The header and filter panel
''' members satisfy IFields; the filter inputs, grid and tabs are extra public properties. Column
''' definitions are written to Shared properties of the nested Grid_Columns structure, and the Grid
''' then receives only that structure's type, so every column is assigned before the Grid is
''' created. Because those properties are Shared, each new instance replaces the column definitions
''' seen by every other instance. The configuration passed in is kept and used as the last step to
''' set up key handling on the tab strip.
''' </summary>
Public Class Fields
    Implements IFields

	Public Property AppScreenID As Integer? = 933

	''' <summary>
	''' Set once in the constructor; its only use here is the UseCustomKeyHandlers call that ends
	''' the constructor.
	''' </summary>
	Private ReadOnly _cfg As Configuration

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
	Public Property Tabs As TabStrip
	Public Property GridTab As Tab
	Public Property EventDateFilterDatePicker As DatePicker
	Public Property EventDateFilterDatePicker_Label As Label
	Public Property FilterEventStatusIDFilterComboBox As ComboBox
	Public Property FilterEventStatusIDFilterComboBox_Label As Label
	Public Property SchedulerIDFilterComboBox As ComboBox
	Public Property SchedulerIDFilterComboBox_Label As Label
	Public Property ScheduleIDFilterComboBox As ComboBox
	Public Property ScheduleIDFilterComboBox_Label As Label
	Public Property JobIDFilterComboBox As ComboBox
	Public Property JobIDFilterComboBox_Label As Label
	Public Property IsScheduledFilterCheckBox As CheckBox
	Public Property IsScheduledFilterCheckBox_Label As Label
	Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
	Public Property DBSearchTextFilterTextBox_Label As Label
	Public Property Grid As Grid

	''' <summary>
	''' The order matters only at the end: the tab strip can be built only after GridTab exists, and
	''' key handlers can be attached only after the tab strip exists. The controls and columns in
	''' between do not depend on each other.
	''' </summary>
	Public Sub New(configuration As Configuration)
		_cfg = configuration

		Me.HeaderPanelTitleLabel = New Label() With {
			.Font = StyleHelper.GetFont(14),
			.ForeColor = Color.White,
			.Caption = "Event Log"
		}

		Me.HeaderPanelSubTitleLabel = New Label() With {
			.Font = StyleHelper.GetFont(12),
			.ForeColor = Color.Yellow
		}

		' The caption is joined once at construction from the current user's display name and
		' role, e.g. a name and role joined by " - ". The label keeps showing whoever was current
		' when this instance was created.
		Me.HeaderPanelUserInfoLabel = New Label() With {
			.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
			.AutoSize = False,
			.Font = StyleHelper.GetFont(8.25F),
			.ForeColor = Color.White,
			.TextAlignment = ContentAlignment.TopRight
		}

		Me.FilterPanelExpandedFilterLabel = New Label() With {
			.Caption = "Filters",
			.Font = StyleHelper.GetFont(14),
			.ForeColor = Color.White
		}

		Me.FilterPanelCollapsedFilterLabel = New Label() With {
			.Caption = "Filters",
			.Font = StyleHelper.GetFont(14),
			.ForeColor = Color.White,
			.TextOrientation = Orientation.Vertical
		}

		' The collapse ("<<") and expand (">>") buttons share the height of 29 used by the Filter
		' and Clear buttons, while the filter inputs below use 23.
		Me.FilterPanelCollapseButton = New Button With {
			.Caption = "<<",
			.Height = 29
		}

		Me.FilterPanelExpandButton = New Button With {
			.Caption = ">>",
			.Height = 29
		}

		' Under the WinForms ampersand convention, "&Filter" and "C&lear" mark different
		' access-key letters (F and l), so keep the two distinct if the captions change.
		Me.FilterPanelFilterButton = New Button With {
			.Caption = "&Filter",
			.Height = 29
		}

		Me.FilterPanelClearButton = New Button With {
			.Caption = "C&lear",
			.Height = 29
		}

		' Starts with an empty caption and is drawn bold at size 8 in a yellow tone, set apart
		' from the white labels around it.
		Me.Filter_ValidationLabel = New Label() With {
			.Caption = "",
			.Font = StyleHelper.GetFont(8, True),
			.ForeColor = Color.FromArgb(255, 247, 91)
		}

		' Only these three filter panel labels get a design permission here; the header labels and
		' the four panel buttons keep whatever default the control provides.
		Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Safe
		Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Safe
		Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Safe

		' The Name "Grid" must match the second argument given to the TabStrip at the end of the
		' constructor.
		Me.GridTab = New Tab() With {
			.Name = "Grid",
			.Caption = "Event Log"
		}
		Me.GridTab.ControlPermissions.SecurityGroup = "System"

		' The display format puts the day first, and the MinValue and MaxValue strings below use
		' the same day/month/year order.
		Me.EventDateFilterDatePicker = New DatePicker With {
			.Name = "EventDateFilterDatePicker",
			.FormatString = "dd/MM/yyyy"
		}
		' This is the only filter marked as required, which is why its label alone carries the
		' trailing asterisk in "Event Date: *".
		Me.EventDateFilterDatePicker.IsRequired = True
		Me.EventDateFilterDatePicker.MinValue = "01/01/2000"
		Me.EventDateFilterDatePicker.MaxValue = "01/01/2050"
		Me.EventDateFilterDatePicker.IsFilter = True
		Me.EventDateFilterDatePicker.Height = 23
		Me.EventDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Safe
		Me.EventDateFilterDatePicker_Label = New Label() With {
			.ForeColor = Color.White,
			.Caption = "Event Date: *"
		}
		Me.EventDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Safe

		' Each filter input after this one follows the same pattern: Name equal to the property
		' name, IsFilter True, height 23, Safe design permission, and a paired label with a white
		' caption and Safe permission.
		Me.FilterEventStatusIDFilterComboBox = New ComboBox With {
			.Name = "FilterEventStatusIDFilterComboBox"
		}
		Me.FilterEventStatusIDFilterComboBox.IsFilter = True
		Me.FilterEventStatusIDFilterComboBox.Height = 23
		Me.FilterEventStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Safe
		Me.FilterEventStatusIDFilterComboBox_Label = New Label() With {
			.ForeColor = Color.White,
			.Caption = "Event Status:"
		}
		Me.FilterEventStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Safe

		Me.SchedulerIDFilterComboBox = New ComboBox With {
			.Name = "SchedulerIDFilterComboBox"
		}
		Me.SchedulerIDFilterComboBox.IsFilter = True
		Me.SchedulerIDFilterComboBox.Height = 23
		Me.SchedulerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Safe
		Me.SchedulerIDFilterComboBox_Label = New Label() With {
			.ForeColor = Color.White,
			.Caption = "Scheduler:"
		}
		Me.SchedulerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Safe

		Me.ScheduleIDFilterComboBox = New ComboBox With {
			.Name = "ScheduleIDFilterComboBox"
		}
		Me.ScheduleIDFilterComboBox.IsFilter = True
		Me.ScheduleIDFilterComboBox.Height = 23
		Me.ScheduleIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Safe
		Me.ScheduleIDFilterComboBox_Label = New Label() With {
			.ForeColor = Color.White,
			.Caption = "Schedule:"
		}
		Me.ScheduleIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Safe

		Me.JobIDFilterComboBox = New ComboBox With {
			.Name = "JobIDFilterComboBox"
		}
		Me.JobIDFilterComboBox.IsFilter = True
		Me.JobIDFilterComboBox.Height = 23
		Me.JobIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Safe
		Me.JobIDFilterComboBox_Label = New Label() With {
			.ForeColor = Color.White,
			.Caption = "Job:"
		}
		Me.JobIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Safe

		' The check box is marked as a filter like the combo boxes, so its checked state is part
		' of the filter set alongside the other inputs.
		Me.IsScheduledFilterCheckBox = New CheckBox With {
			.Name = "IsScheduledFilterCheckBox"
		}
		Me.IsScheduledFilterCheckBox.IsFilter = True
		Me.IsScheduledFilterCheckBox.Height = 23
		Me.IsScheduledFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Safe
		Me.IsScheduledFilterCheckBox_Label = New Label() With {
			.ForeColor = Color.White,
			.Caption = "Scheduled Only?:"
		}
		Me.IsScheduledFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Safe

		' Free-text search input; unlike the date picker it has no required flag or value range.
		Me.DBSearchTextFilterTextBox = New NonMaskedTextBox With {
			.Name = "DBSearchTextFilterTextBox"
		}
		Me.DBSearchTextFilterTextBox.IsFilter = True
		Me.DBSearchTextFilterTextBox.Height = 23
		Me.DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Safe
		Me.DBSearchTextFilterTextBox_Label = New Label() With {
			.ForeColor = Color.White,
			.Caption = "Search:"
		}
		Me.DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Safe

		' The six COLUMN_* columns are all Boolean, Invisible and have no caption. Their names are
		' string literals, not DAL field constants. Only COLUMN_ERRORBUTTON differs, with a width
		' of 21 and a left pin.
		Grid_Columns.COLUMN_ISVALID = New GridColumn(
			"COLUMN_ISVALID",
			ColumnType.Boolean,
			Nothing,
			Nothing,
			PinnedColumnPosition.None,
			PermissionType.Invisible,
			False,
			False,
			False,
			False,
			Nothing,
			Nothing,
			Nothing,
			Nothing,
			ColumnSummaryType.None,
			Nothing,
			False
		)
		Grid_Columns.COLUMN_HASCHANGED = New GridColumn(
			"COLUMN_HASCHANGED",
			ColumnType.Boolean,
			Nothing,
			Nothing,
			PinnedColumnPosition.None,
			PermissionType.Invisible,
			False,
			False,
			False,
			False,
			Nothing,
			Nothing,
			Nothing,
			Nothing,
			ColumnSummaryType.None,
			Nothing,
			False
		)
		Grid_Columns.COLUMN_ISDELETED = New GridColumn(
			"COLUMN_ISDELETED",
			ColumnType.Boolean,
			Nothing,
			Nothing,
			PinnedColumnPosition.None,
			PermissionType.Invisible,
			False,
			False,
			False,
			False,
			Nothing,
			Nothing,
			Nothing,
			Nothing,
			ColumnSummaryType.None,
			Nothing,
			False
		)
		Grid_Columns.COLUMN_ERRORFLAG = New GridColumn(
			"COLUMN_ERRORFLAG",
			ColumnType.Boolean,
			Nothing,
			Nothing,
			PinnedColumnPosition.None,
			PermissionType.Invisible,
			False,
			False,
			False,
			False,
			Nothing,
			Nothing,
			Nothing,
			Nothing,
			ColumnSummaryType.None,
			Nothing,
			False
		)
		' Although Invisible like the other bookkeeping columns, this one is pinned Left with
		' width 21, so its place among pinned columns is fixed if its permission changes.
		Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn(
			"COLUMN_ERRORBUTTON",
			ColumnType.Boolean,
			Nothing,
			21,
			PinnedColumnPosition.Left,
			PermissionType.Invisible,
			False,
			False,
			False,
			False,
			Nothing,
			Nothing,
			Nothing,
			Nothing,
			ColumnSummaryType.None,
			Nothing,
			False
		)
		Grid_Columns.COLUMN_ERRORTEXT = New GridColumn(
			"COLUMN_ERRORTEXT",
			ColumnType.Boolean,
			Nothing,
			Nothing,
			PinnedColumnPosition.None,
			PermissionType.Invisible,
			False,
			False,
			False,
			False,
			Nothing,
			Nothing,
			Nothing,
			Nothing,
			ColumnSummaryType.None,
			Nothing,
			False
		)
		' From here on, column names come from the EventLog_List field constants, so a rename
		' there carries through. EventDate through TrafficLightID are all Invisible with no
		' caption or width; their column types differ (Boolean, Text, Original).
		Grid_Columns.EventDate = New GridColumn(
			ZALRONOR.Common.DAL.Silos.EventLog_List.Fields.EVENTDATE,
			ColumnType.Boolean,
			Nothing, 'Caption
			Nothing, 'Width
			PinnedColumnPosition.None,
			PermissionType.Invisible,
			False,
			False,
			False,
			False,
			Nothing,
			Nothing,
			Nothing,
			Nothing,
			ColumnSummaryType.None,
			Nothing,
			False
		)
		' Uses the same EVENTLOGID constant that is passed to the Grid constructor as its third
		' argument.
		Grid_Columns.EventLogID = New GridColumn(
			ZALRONOR.Common.DAL.Silos.EventLog_List.Fields.EVENTLOGID,
			ColumnType.Text,
			Nothing, 'Caption
			Nothing, 'Width
			PinnedColumnPosition.None,
			PermissionType.Invisible,
			False,
			False,
			False,
			False,
			Nothing,
			Nothing,
			Nothing,
			Nothing,
			ColumnSummaryType.None,
			Nothing,
			False
		)
		Grid_Columns.FilterEventStatusID = New GridColumn(
			ZALRONOR.Common.DAL.Silos.EventLog_List.Fields.FILTEREVENTSTATUSID,
			ColumnType.Text,
			Nothing, 'Caption
			Nothing, 'Width
			PinnedColumnPosition.None,
			PermissionType.Invisible,
			False,
			False,
			False,
			False,
			Nothing,
			Nothing,
			Nothing,
			Nothing,
			ColumnSummaryType.None,
			Nothing,
			False
		)
		Grid_Columns.IsScheduled = New GridColumn(
			ZALRONOR.Common.DAL.Silos.EventLog_List.Fields.ISSCHEDULED,
			ColumnType.Original,
			Nothing, 'Caption
			Nothing, 'Width
			PinnedColumnPosition.None,
			PermissionType.Invisible,
			False,
			False,
			False,
			False,
			Nothing,
			Nothing,
			Nothing,
			Nothing,
			ColumnSummaryType.None,
			Nothing,
			False
		)
		Grid_Columns.JobID = New GridColumn(
			ZALRONOR.Common.DAL.Silos.EventLog_List.Fields.JOBID,
			ColumnType.Text,
			Nothing, 'Caption
			Nothing, 'Width
			PinnedColumnPosition.None,
			PermissionType.Invisible,
			False,
			False,
			False,
			False,
			Nothing,
			Nothing,
			Nothing,
			Nothing,
			ColumnSummaryType.None,
			Nothing,
			False
		)
		Grid_Columns.ScheduleID = New GridColumn(
			ZALRONOR.Common.DAL.Silos.EventLog_List.Fields.SCHEDULEID,
			ColumnType.Text,
			Nothing, 'Caption
			Nothing, 'Width
			PinnedColumnPosition.None,
			PermissionType.Invisible,
			False,
			False,
			False,
			False,
			Nothing,
			Nothing,
			Nothing,
			Nothing,
			ColumnSummaryType.None,
			Nothing,
			False
		)
		Grid_Columns.SchedulerID = New GridColumn(
			ZALRONOR.Common.DAL.Silos.EventLog_List.Fields.SCHEDULERID,
			ColumnType.Text,
			Nothing, 'Caption
			Nothing, 'Width
			PinnedColumnPosition.None,
			PermissionType.Invisible,
			False,
			False,
			False,
			False,
			Nothing,
			Nothing,
			Nothing,
			Nothing,
			ColumnSummaryType.None,
			Nothing,
			False
		)
		Grid_Columns.TrafficLightID = New GridColumn(
			ZALRONOR.Common.DAL.Silos.EventLog_List.Fields.TRAFFICLIGHTID,
			ColumnType.Text,
			Nothing, 'Caption
			Nothing, 'Width
			PinnedColumnPosition.None,
			PermissionType.Invisible,
			False,
			False,
			False,
			False,
			Nothing,
			Nothing,
			Nothing,
			Nothing,
			ColumnSummaryType.None,
			Nothing,
			False
		)
		' Visible columns switch to Breadcrumb permission and pass "System" as the security group.
		' The Width slot stays Nothing here, and 200 goes to the eleventh parameter instead.
		' CompositeEventStatusName (55), UserName (100), ScheduleName (50) and SchedulerServerName
		' (50) follow the same positional pattern.
		Grid_Columns.JobDisplayName = New GridColumn(
			ZALRONOR.Common.DAL.Silos.EventLog_List.Fields.JOBDISPLAYNAME,
			ColumnType.Boolean,
			"Job", 'Caption
			Nothing, 'Width
			PinnedColumnPosition.None,
			PermissionType.Breadcrumb,
			False,
			False,
			False,
			False,
			200,
			Nothing,
			Nothing,
			"System", 'SecurityGroup
			ColumnSummaryType.None,
			Nothing,
			False
		)
		' The date/time columns use a longer overload: width 140 in the Width slot, MiddleCenter
		' alignment, and the same "dd MMM yyyy HH:mm" pattern passed twice. That pattern gives a
		' two-digit day, abbreviated month name, four-digit year and 24-hour time.
		' EndLocalDateTime and ScheduleDateTime repeat these arguments exactly.
		Grid_Columns.StartLocalDateTime = New GridColumn(
			ZALRONOR.Common.DAL.Silos.EventLog_List.Fields.STARTLOCALDATETIME,
			ColumnType.Boolean,
			"Start Date/Time",
			140,
			PinnedColumnPosition.None,
			PermissionType.Breadcrumb,
			False,
			False,
			False,
			False,
			Nothing,
			Nothing,
			Nothing,
			"System",
			ColumnSummaryType.None,
			Nothing,
			False,
			Nothing,
			ContentAlignment.MiddleCenter,
			Nothing,
			Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm"
		)
		Grid_Columns.EndLocalDateTime = New GridColumn(
			ZALRONOR.Common.DAL.Silos.EventLog_List.Fields.ENDLOCALDATETIME,
			ColumnType.Boolean,
			"End Date/Time",
			140,
			PinnedColumnPosition.None,
			PermissionType.Breadcrumb,
			False,
			False,
			False,
			False,
			Nothing,
			Nothing,
			Nothing,
			"System",
			ColumnSummaryType.None,
			Nothing,
			False,
			Nothing,
			ContentAlignment.MiddleCenter,
			Nothing,
			Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm"
		)
		' The vbCrLf splits the header across two lines ("Duration" above "(secs)"). It is aligned
		' right, and both format patterns show one decimal with group separators. For example, in
		' an English culture 1234.56 renders as "1,234.6" under either pattern, and 0.04 renders
		' as "0.0" because of the zero before the decimal point.
		Grid_Columns.EventSeconds = New GridColumn(
			ZALRONOR.Common.DAL.Silos.EventLog_List.Fields.EVENTSECONDS,
			ColumnType.Text,
			"Duration" & vbCrLf & "(secs)",
			90,
			PinnedColumnPosition.None,
			PermissionType.Breadcrumb,
			False,
			False,
			False,
			False,
			Nothing,
			Nothing,
			Nothing,
			"System",
			ColumnSummaryType.None,
			Nothing,
			False,
			Nothing,
			ContentAlignment.MiddleRight,
			Nothing,
			Nothing,
			Nothing, "#####,###,###,###,##0.0", "n1"
		)
		' Has no width in the Width slot; 55 goes to the eleventh parameter, as with
		' JobDisplayName.
		Grid_Columns.CompositeEventStatusName = New GridColumn(
			ZALRONOR.Common.DAL.Silos.EventLog_List.Fields.COMPOSITEEVENTSTATUSNAME,
			ColumnType.Boolean,
			"Event Status",
			Nothing, 'Width
			PinnedColumnPosition.None,
			PermissionType.Breadcrumb,
			False,
			False,
			False,
			False,
			55,
			Nothing,
			Nothing,
			"System",
			ColumnSummaryType.None,
			Nothing,
			False
		)
		Grid_Columns.UserName = New GridColumn(
			ZALRONOR.Common.DAL.Silos.EventLog_List.Fields.USERNAME,
			ColumnType.Boolean,
			"Username", 'Caption
			Nothing, 'Width
			PinnedColumnPosition.None,
			PermissionType.Breadcrumb,
			False,
			False,
			False,
			False,
			100,
			Nothing,
			Nothing,
			"System", 'SecurityGroup
			ColumnSummaryType.None,
			Nothing,
			False
		)

		' ScheduleName and SchedulerServerName pass the same 50 in the eleventh position and
		' otherwise share every argument with UserName.
		Grid_Columns.ScheduleName = New GridColumn(
			ZALRONOR.Common.DAL.Silos.EventLog_List.Fields.SCHEDULENAME,
			ColumnType.Boolean,
			"Schedule", 'Caption
			Nothing, 'Width
			PinnedColumnPosition.None,
			PermissionType.Breadcrumb,
			False,
			False,
			False,
			False,
			50,
			Nothing,
			Nothing,
			"System", 'SecurityGroup
			ColumnSummaryType.None,
			Nothing,
			False
		)
		Grid_Columns.ScheduleDateTime = New GridColumn(
			ZALRONOR.Common.DAL.Silos.EventLog_List.Fields.SCHEDULEDATETIME,
			ColumnType.Boolean,
			"Schedule Date/Time",
			140,
			PinnedColumnPosition.None,
			PermissionType.Breadcrumb,
			False,
			False,
			False,
			False,
			Nothing,
			Nothing,
			Nothing,
			"System",
			ColumnSummaryType.None,
			Nothing,
			False,
			Nothing,
			ContentAlignment.MiddleCenter,
			Nothing,
			Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm"
		)
		Grid_Columns.SchedulerServerName = New GridColumn(
			ZALRONOR.Common.DAL.Silos.EventLog_List.Fields.SCHEDULERSERVERNAME,
			ColumnType.Boolean,
			"Schedule Server", 'Caption
			Nothing, 'Width
			PinnedColumnPosition.None,
			PermissionType.Breadcrumb,
			False,
			False,
			False,
			False,
			50,
			Nothing,
			Nothing,
			"System", 'SecurityGroup
			ColumnSummaryType.None,
			Nothing,
			False
		)
		' The only button column and the only Safe-permission column. Its name is a literal rather
		' than a DAL constant, it is pinned to the Right with width 28, and it is the only column
		' whose seventh argument is True.
		Grid_Columns.EditEventLogButton = New GridColumn(
			"GRID_EDITEVENTLOGBUTTON",
			ColumnType.Button,
			">>", 'Caption
			28,
			PinnedColumnPosition.Right,
			PermissionType.Safe,
			True,
			False,
			False,
			False,
			Nothing,
			Nothing,
			Nothing,
			"System", 'SecurityGroup
			ColumnSummaryType.None,
			Nothing,
			False
		)

		' The Grid receives the column structure by type, not by instance, so it depends on the
		' Shared properties assigned above. Its third argument is the EVENTLOGID field name, and
		' it shares the "System" security group used by the tab and the visible columns.
		Grid = New Grid(
			"Grid",
			GetType(Grid_Columns),
			ZALRONOR.Common.DAL.Silos.EventLog_List.Fields.EVENTLOGID,
			PermissionType.Safe,
			False,
			False,
			True,
			False,
			False,
			False,
			"System", 'Security Group
			False,
			Nothing
		)

		' The strip holds one tab. The "Grid" string matches GridTab.Name, so changing either name
		' without the other breaks the link between them.
		Me.Tabs = New TabStrip(
			New System.Collections.Generic.List(Of Tab)({
				Me.GridTab
			}),
			"Grid"
		)

		' Must come after Tabs is assigned; calling it earlier would dereference Nothing and throw
		' a NullReferenceException.
		Me.Tabs.UseCustomKeyHandlers(_cfg)
	End Sub

	''' <summary>
	''' Holds only Shared properties, so it is never instantiated and serves as a column registry
	''' passed to the Grid by type. To add a column, declare a property here and assign it in the
	''' constructor before the Grid is built; an unassigned property stays Nothing. All Fields
	''' instances share these values, and the most recent constructor call wins.
	''' </summary>
	Friend Structure Grid_Columns
		'Inline Grid Editors
		Public Shared Property COLUMN_ISVALID As GridColumn
		Public Shared Property COLUMN_HASCHANGED As GridColumn
		Public Shared Property COLUMN_ISDELETED As GridColumn
		Public Shared Property COLUMN_ERRORFLAG As GridColumn
		Public Shared Property COLUMN_ERRORBUTTON As GridColumn
		Public Shared Property COLUMN_ERRORTEXT As GridColumn

		'Datacolumns
		Public Shared Property EventDate As GridColumn
		''' <summary>
		''' The data columns below mirror the EventLog_List field constants one to one. Keep the
		''' assignments in the constructor in step with this list.
		''' </summary>
		Public Shared Property EventLogID As GridColumn
		Public Shared Property FilterEventStatusID As GridColumn
		Public Shared Property IsScheduled As GridColumn
		Public Shared Property JobID As GridColumn
		Public Shared Property ScheduleID As GridColumn
		Public Shared Property SchedulerID As GridColumn
		Public Shared Property TrafficLightID As GridColumn
		''' <summary>
		''' JobDisplayName through SchedulerServerName are the columns given captions and Breadcrumb
		''' permission. The group above them stays Invisible.
		''' </summary>
		Public Shared Property JobDisplayName As GridColumn
		Public Shared Property StartLocalDateTime As GridColumn
		Public Shared Property EndLocalDateTime As GridColumn
		Public Shared Property EventSeconds As GridColumn
		Public Shared Property CompositeEventStatusName As GridColumn
		Public Shared Property UserName As GridColumn
		Public Shared Property ScheduleName As GridColumn
		Public Shared Property ScheduleDateTime As GridColumn
		Public Shared Property SchedulerServerName As GridColumn

		'Grid Specific Buttons
		Public Shared Property EditEventLogButton As GridColumn
	End Structure
End Class
End Namespace
