' Builds and holds every control for a job cost summary list screen: header labels, a collapsible
' filter panel, client, status and date-range filter inputs, a two-tab strip and a results grid.
' All the work happens in the constructor. It creates each control with its caption, font and
' size, sets permissions and the "Job Costs" security group, and defines the grid columns as
' shared properties of Grid_Columns. It then builds the grid from that type and finally the tab
' strip. The order is fixed: columns must be assigned before the grid is created, and both tabs
' before the strip that lists them. Other code reaches the controls through the public properties,
' some of them through the IFields interface.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.DAL.Silos

Imports RalnoRo.Reporting.Models
Imports RalnoRo.WinForms.Reporting

Namespace Job_CostSummary.List
    ''' <summary>
    ''' The header and filter panel controls, the tab strip and AppScreenID are exposed through
    ''' IFields. The filter inputs, the two tabs, the report and the grid are public on the class
    ''' only, so code holding just an IFields reference cannot reach them.
    ''' </summary>
    Public Class Fields
        Implements IFields

#Region "Class Fields"

        ''' <summary>
        ''' The configuration given to the constructor. It is read only once, when the finished tab
        ''' strip is handed it through UseCustomKeyHandlers. Because it is ReadOnly, it cannot be
        ''' replaced after construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "Controls"

        'HEADER CONTROLS
        Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
        ''' <summary>
        ''' Created with a 12-point yellow font but no caption, so it shows nothing until a caption
        ''' is set after construction.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Its caption is composed once, at construction, from WFSV.CurrentUser as display name, a
        ''' dash and the role. A later change of current user is not reflected unless a new Fields
        ''' is built.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel
        'FILTER PANEL CONTROLS
        Public Property FilterPanelClearButton As Buttons.Button Implements IFields.FilterPanelClearButton
        Public Property FilterPanelFilterButton As Buttons.Button Implements IFields.FilterPanelFilterButton
        Public Property FilterPanelExpandedFilterLabel As Labels.Label Implements IFields.FilterPanelExpandedFilterLabel
        Public Property FilterPanelCollapsedFilterLabel As Labels.Label Implements IFields.FilterPanelCollapsedFilterLabel
        Public Property FilterPanelCollapseButton As Buttons.Button Implements IFields.FilterPanelCollapseButton
        Public Property FilterPanelExpandButton As Buttons.Button Implements IFields.FilterPanelExpandButton
        Public Property Filter_ValidationLabel As Labels.Label Implements IFields.Filter_ValidationLabel
        'FORM CONTROLS
        Public Property AppScreenID As Integer? = 2628 Implements IFields.AppScreenID

        ''' <summary>
        ''' Built last in the constructor, because the strip is created from a list that already
        ''' contains both tabs.
        ''' </summary>
        Public Property Tabs As Tabs.TabStrip Implements IFields.Tabs

        ''' <summary>
        ''' Both tabs name the "Job Costs" security group, the same group given to the grid and to
        ''' its visible columns.
        ''' </summary>
        Public Property GridTab As Tabs.Tab
        Public Property ReportTab As Tabs.Tab

        ''' <summary>
        ''' The constructor does not assign this property, so it is Nothing right after
        ''' construction.
        ''' </summary>
        Public Property Report_TabReport As Common.Reports.Job_CostSummary.PDF.Report

        ''' <summary>
        ''' Each filter input has a matching _Label property that carries its white caption text.
        ''' </summary>
        Public Property ClientIDFilterComboBox As ComboBoxes.ComboBox
        Public Property ClientIDFilterComboBox_Label As Labels.Label
        Public Property JobStatusIDFilterComboBox As ComboBoxes.ComboBox
        Public Property JobStatusIDFilterComboBox_Label As Labels.Label
        ''' <summary>
        ''' Start dates and completion dates each have a from picker and a to picker, so the four
        ''' pickers form two date ranges.
        ''' </summary>
        Public Property JobStartDateFromFilterDatePicker As DateTimePickers.DatePicker
        Public Property JobStartDateFromFilterDatePicker_Label As Labels.Label
        Public Property JobStartDateToFilterDatePicker As DateTimePickers.DatePicker
        Public Property JobStartDateToFilterDatePicker_Label As Labels.Label
        Public Property JobCompletionDateFromFilterDatePicker As DateTimePickers.DatePicker
        Public Property JobCompletionDateFromFilterDatePicker_Label As Labels.Label
        Public Property JobCompletionDateToFilterDatePicker As DateTimePickers.DatePicker
        Public Property JobCompletionDateToFilterDatePicker_Label As Labels.Label

        ''' <summary>
        ''' Created near the end of the constructor from the Grid_Columns type, so it depends on
        ''' every column property having been assigned first.
        ''' </summary>
        Public Property Grid As Grids.Grid

        ''' <summary>
        ''' Holds no instance data: every member is a Shared property, so the column definitions
        ''' belong to the type, not to a Fields instance. Constructing another Fields reassigns all
        ''' of them, and code that reads Grid_Columns afterwards gets the objects from the most
        ''' recent construction.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' Bookkeeping columns for row validity, change and delete state, and error display;
            ''' each is built as a hidden text column without a caption.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' Data columns. The four ids are hidden numeric columns, while the rest carry header
            ''' captions and ReadWrite permission under the "Job Costs" group.
            ''' </summary>
            Public Shared Property ClientID As GridColumn
            Public Shared Property JobID As GridColumn
            Public Shared Property JobStatusID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property JobNo As GridColumn
            Public Shared Property ClientName As GridColumn
            Public Shared Property JobStatusName As GridColumn
            Public Shared Property StartDate As GridColumn
            Public Shared Property CompletionDate As GridColumn
            ''' <summary>
            ''' The four cost columns are numeric with a Sum summary, so the grid totals each one,
            ''' and both the cell values and the totals use the c2 format.
            ''' </summary>
            Public Shared Property ProductCost As GridColumn
            Public Shared Property DeliveryCost As GridColumn
            Public Shared Property LabourCost As GridColumn
            Public Shared Property TotalCost As GridColumn

            ''' <summary>
            ''' Button column pinned to the right. Unlike the data columns, it has ReadOnly
            ''' permission and a button label as its header.
            ''' </summary>
            Public Shared Property ViewJob_CostButton As GridColumn
        End Structure


#End Region

#Region "Constructors"

        ''' <summary>
        ''' Creates the controls in dependency order: header and filter panel labels and buttons,
        ''' then their permissions, the tabs, the filter inputs, the columns, the grid and finally
        ''' the tab strip. The configuration is stored first because the last step passes it on.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

            'HEADER CONTROLS
            HeaderPanelTitleLabel = New Labels.Label With {
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .Caption = "Job Costs Summary"
            }
            HeaderPanelSubTitleLabel = New Labels.Label With {
                .Font = StyleHelper.GetFont(12),
                .ForeColor = Color.Yellow
            }
            ' AutoSize is switched off so the label keeps the box it is given, and TopRight
            ' alignment keeps the text against that box's right edge.
            HeaderPanelUserInfoLabel = New Labels.Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25F, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            ' The expanded and collapsed panels each get their own label with the same caption and
            ' font; only the collapsed one has vertical text orientation.
            FilterPanelExpandedFilterLabel = New Labels.Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Color.White
            }

            FilterPanelCollapsedFilterLabel = New Labels.Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

            ' Collapse and expand are separate buttons with opposite arrow captions. They share
            ' the 29 height with the filter and clear buttons, so the four buttons line up at the
            ' same size.
            FilterPanelCollapseButton = New Buttons.Button With {
                .Caption = "<<",
                .Height = 29
            }

            FilterPanelExpandButton = New Buttons.Button With {
                .Caption = ">>",
                .Height = 29
            }

            FilterPanelFilterButton = New Buttons.Button With {
                .Caption = "&Filter",
                .Height = 29
            }

            FilterPanelClearButton = New Buttons.Button With {
                .Caption = "C&lear",
                .Height = 29
            }

            ' Shown in bold 8-point pale yellow, and created blank, so it displays nothing until a
            ' caption is assigned to it.
            Filter_ValidationLabel = New Labels.Label With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

            'STOP ADMIN ONLY USERS FROM SEEING THE FILTER PANEL - or implement all together
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly


            'FORM CONTROLS
            GridTab = New Tabs.Tab With {.Name = "Grid", .Caption = "Job Costs Summary"}
            ' Access to both tabs is tied to the "Job Costs" security group. The grid, the visible
            ' columns and the button column name the same group, so renaming it means changing
            ' every occurrence in this constructor.
            GridTab.ControlPermissions.SecurityGroup = "Job Costs"
            ReportTab = New Tabs.Tab With {.Name = "Report", .Caption = "Report"}
            ReportTab.ControlPermissions.SecurityGroup = "Job Costs"

            ' Every filter input is marked IsFilter, is 23 high and has a Name equal to its
            ' property name. Each input and each caption label gets ReadOnly design permission
            ' right after it is created.
            ClientIDFilterComboBox = New ComboBoxes.ComboBox With {.IsFilter = True, .Height = 23, .Name = "ClientIDFilterComboBox"}
            ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ClientIDFilterComboBox_Label = New Labels.Label With {.ForeColor = Color.White, .Caption = "Client:"}
            ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            JobStatusIDFilterComboBox = New ComboBoxes.ComboBox With {.IsFilter = True, .Height = 23, .Name = "JobStatusIDFilterComboBox"}
            JobStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            JobStatusIDFilterComboBox_Label = New Labels.Label With {.ForeColor = Color.White, .Caption = "Job Status:"}
            JobStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' Uses a day-first display format. The min and max values are parsed with CDate from
            ' literals whose day and month parts are equal, so the result is the same under
            ' day-first or month-first culture settings. All four pickers share this format and
            ' these bounds.
            JobStartDateFromFilterDatePicker = New DateTimePickers.DatePicker With {.IsFilter = True, .Height = 23, .Name = "JobStartDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/2000"), .MaxValue = CDate("01/01/2050")}
            JobStartDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            JobStartDateFromFilterDatePicker_Label = New Labels.Label With {.ForeColor = Color.White, .Caption = "Start From Date:"}
            JobStartDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            JobStartDateToFilterDatePicker = New DateTimePickers.DatePicker With {.IsFilter = True, .Height = 23, .Name = "JobStartDateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/2000"), .MaxValue = CDate("01/01/2050")}
            JobStartDateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            JobStartDateToFilterDatePicker_Label = New Labels.Label With {.ForeColor = Color.White, .Caption = "Start To Date:"}
            JobStartDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            JobCompletionDateFromFilterDatePicker = New DateTimePickers.DatePicker With {.IsFilter = True, .Height = 23, .Name = "JobCompletionDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/2000"), .MaxValue = CDate("01/01/2050")}
            JobCompletionDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            JobCompletionDateFromFilterDatePicker_Label = New Labels.Label With {.ForeColor = Color.White, .Caption = "Completed From Date:"}
            JobCompletionDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            JobCompletionDateToFilterDatePicker = New DateTimePickers.DatePicker With {.IsFilter = True, .Height = 23, .Name = "JobCompletionDateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/2000"), .MaxValue = CDate("01/01/2050")}
            JobCompletionDateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            JobCompletionDateToFilterDatePicker_Label = New Labels.Label With {.ForeColor = Color.White, .Caption = "Completed To Date:"}
            JobCompletionDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' These columns use fixed internal names rather than constants from the data layer.
            ' All six are Hidden TextBox columns with no caption.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only system column pinned to the left, so the error button stays at the left
            ' edge during horizontal scrolling. It is also the only one with a value (21) in the
            ' fourth argument, the position where JobNo has 60, the date and cost columns 90 and
            ' the button column 94.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Data column names come from the ZALRONOR.Common.DAL.Silos.Job_CostSummary.Fields
            ' constants, which ties each column to a field of that data-layer type. The id columns
            ' are hidden numerics.
            Grid_Columns.ClientID = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_CostSummary.Fields.CLIENTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.JobID = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_CostSummary.Fields.JOBID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.JobStatusID = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_CostSummary.Fields.JOBSTATUSID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_CostSummary.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' JobNo is numeric, right-aligned and formatted with d0, so a value of 1042 shows as
            ' 1042, with no decimals.
            Grid_Columns.JobNo = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_CostSummary.Fields.JOBNO, ColumnType.Numeric, "Job No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Job Costs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
            Grid_Columns.ClientName = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_CostSummary.Fields.CLIENTNAME, ColumnType.TextBox, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 100, Nothing, Nothing, "Job Costs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.JobStatusName = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_CostSummary.Fields.JOBSTATUSNAME, ColumnType.TextBox, "Job Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 25, Nothing, Nothing, "Job Costs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Start and completion dates are TextBox columns given the dd MMM yyyy pattern, which
            ' renders a two-digit day, an abbreviated month name and a four-digit year, centred in
            ' the cell.
            Grid_Columns.StartDate = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_CostSummary.Fields.STARTDATE, ColumnType.TextBox, "Start Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Job Costs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            Grid_Columns.CompletionDate = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_CostSummary.Fields.COMPLETIONDATE, ColumnType.TextBox, "Completion Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Job Costs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' Sum summary formatted with c2. For example, cost values of 120.5 and 79.5 total 200
            ' and display as 200.00 with the current culture's currency symbol; a single value of
            ' 79.5 shows as 79.50.
            Grid_Columns.ProductCost = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_CostSummary.Fields.PRODUCTCOST, ColumnType.Numeric, "Product Cost", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Job Costs", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            Grid_Columns.DeliveryCost = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_CostSummary.Fields.DELIVERYCOST, ColumnType.Numeric, "Delivery Cost", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Job Costs", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            Grid_Columns.LabourCost = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_CostSummary.Fields.LABOURCOST, ColumnType.Numeric, "Labour Cost", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Job Costs", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' TotalCost maps its own data field, just like the three cost columns above it;
            ' nothing in this class derives it from them.
            Grid_Columns.TotalCost = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_CostSummary.Fields.TOTALCOST, ColumnType.Numeric, "Total Cost", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Job Costs", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

            ' The name is a literal, not a data-layer field constant, so the column is not bound
            ' to a field. It is ReadOnly and pinned right, and it is the only column whose seventh
            ' argument is True.
            Grid_Columns.ViewJob_CostButton = New GridColumn("GRID_VIEWJOB_COSTBUTTON", ColumnType.Button, "Job Costs >>", 94, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnly, True, False, False, False, Nothing, Nothing, Nothing, "Job Costs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The third argument is the JOBID field, the same one behind the hidden JobID column.
            ' The grid receives the column type rather than the column objects, which is why every
            ' Grid_Columns property is assigned above. A column declared in the structure but
            ' never assigned would still be Nothing here.
            Grid = New Grids.Grid("Grid", GetType(Grid_Columns), ZALRONOR.Common.DAL.Silos.Job_CostSummary.Fields.JOBID, PermissionType.ReadOnly, False, False, True, False, False, False, "Job Costs", False, Nothing, Nothing, Nothing, False, False)

            ' The "Grid" argument equals GridTab's Name, and the list places the grid tab before
            ' the report tab. Renaming GridTab means changing this string too.
            Tabs = New Tabs.TabStrip(New List(Of Tabs.Tab)({GridTab, ReportTab}), "Grid")
            ' Runs only after the strip exists, and is the only place in the class where _cfg is
            ' read.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

#End Region

    End Class

End Namespace
