Option Explicit On
Option Infer Off
Option Strict On

Imports ZALRONOR.Common.DAL.Caches
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.Primitives
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Docking
Imports Controls = RalnoRo.WinForms.Controls
Imports Grids = RalnoRo.WinForms.Controls.Grids
Imports Helpers = RalnoRo.WinForms.Helpers
Imports WinControls = Telerik.WinControls
Imports Silos = ZALRONOR.Common.DAL.Silos

Namespace Job.List

'''-------------------------------------------------------------------------------------------------
''' <summary>
'''   Fields Class.
''' </summary>
'''
'''===================================================================================================

Partial Public Class Fields

#Region "Code"
    ''' <summary>
    ''' Builds every control of the jobs list screen in one pass: header labels, the filter panel's
    ''' buttons and labelled filter inputs, the Grid and Report tabs with an Add Job button, a
    ''' column definition for each job field, then the grid and the tab strip that holds both tabs.
    ''' The configuration is stored first because the last step hands it to the tab strip's key
    ''' handlers. Each column is assigned to Grid_Columns before the grid is built with
    ''' GetType(Grid_Columns), and both tabs exist before the TabStrip is made from them. Most
    ''' filter inputs and their labels get the DataView permission type, and most user-facing
    ''' columns get the "Jobs" security group.
    ''' </summary>
    Public Sub New(configuration As RalnoRo.WinForms.Base.Configuration)

        ' Stored before anything else because the constructor's final step,
        ' Tabs.UseCustomKeyHandlers, is passed this same configuration; no other step here reads
        ' it.
        _cfg = configuration

        ' The header title has a fixed caption, while the subtitle below gets no caption in this
        ' constructor. All four header labels get their font from StyleHelper.GetFont with the
        ' last two flags False.
        HeaderPanelTitleLabel = New Controls.Labels.Label() _
            With {
                .Font = Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Jobs"
            }

        ' Only the font and a yellow fore colour are set here, so the subtitle shows nothing until
        ' some other code gives it a caption.
        HeaderPanelSubTitleLabel = New Controls.Labels.Label() _
            With {
                .Font = Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

        ' The caption is joined once, at construction, from the current user's DisplayName and
        ' UserRole with " - " between them, so a user "Sam" with role "Admin" reads "Sam - Admin".
        ' A later change of current user is not picked up by this label. AutoSize is off so the
        ' label keeps the bounds layout gives it, and TopRight alignment pins the text to that
        ' area's right edge.
        HeaderPanelUserInfoLabel = New Controls.Labels.Label() _
        With {
            .Caption = WFSV.CurrentUser.DisplayName + " - " + WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = Helpers.StyleHelper.GetFont(8.25, False, False),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }

        ' The expanded and collapsed labels share the caption "Filters"; only the collapsed one
        ' below turns its text vertical to fit a narrow collapsed strip.
        FilterPanelExpandedFilterLabel = New Controls.Labels.Label() _
            With {
                .Caption = "Filters",
                .Font = Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White
            }

        ' Same caption and font as the expanded label; TextOrientation.Vertical is the only
        ' difference between the two.
        FilterPanelCollapsedFilterLabel = New Controls.Labels.Label() _
            With {
                .Caption = "Filters",
                .Font = Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

        ' Collapse and expand are separate buttons with "<<" and ">>" captions rather than one
        ' toggling button; both share the height of 29 used by every action button here.
        FilterPanelCollapseButton = New Controls.Buttons.Button() _
            With {.Caption = "<<", .Height = 29}

        ' The ">>" counterpart of the collapse button above, kept at the same height so the two
        ' line up.
        FilterPanelExpandButton = New Controls.Buttons.Button() _
            With {.Caption = ">>", .Height = 29}

        ' The ampersand follows the WinForms convention of marking the next letter as the access
        ' key, which makes F the key for Filter.
        FilterPanelFilterButton = New Controls.Buttons.Button() _
            With {.Caption = "&Filter", .Height = 29}

        ' Here the ampersand sits before "l", so the access key is L rather than C.
        FilterPanelClearButton = New Controls.Buttons.Button() _
            With {.Caption = "C&lear", .Height = 29}


        ' Starts with an empty caption and bold 8-point text. Color.FromArgb with three arguments
        ' takes red, green and blue, so (255, 247, 91) is a pale yellow close to the subtitle's
        ' colour.
        Filter_ValidationLabel = New Controls.Labels.Label() _
            With {.Caption = "", .Font = Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' The two panel labels, like the validation label below, carry only a DesignPermissionType
        ' and no security group.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.DataView
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.DataView

        ' Uses the same DataView permission type as the filter inputs it reports on.
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.DataView


        ' The Name "Grid" is the same string passed to the TabStrip at the end as its selected
        ' tab, so renaming one without the other breaks that match.
        GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab _
            With {
                .Name = "Grid",
                .Caption = "Jobs"
                 }
        ' Both tabs use the "Jobs" security group, the same group given to the Add Job button and
        ' to most visible grid columns.
        GridTab.ControlPermissions.SecurityGroup = "Jobs"
        ' Built the same way as GridTab; its position after GridTab in the list passed to the
        ' TabStrip sets the tab order.
        ReportTab = New RalnoRo.WinForms.Layout.Tabs.Tab _
            With {
                .Name = "Report",
                .Caption = "Report"
                 }
        ReportTab.ControlPermissions.SecurityGroup = "Jobs"

        ' The only button in this constructor with IsDataAction set and with a security group; the
        ' filter panel buttons get neither. "&Add Job" follows the same ampersand convention,
        ' making A its access key.
        AddJobButton = New Controls.Buttons.Button() _
            With {
                .Caption = "&Add Job",
                .Name = "AddJob",
                .Height = 29,
                .IsDataAction = True
            }
        AddJobButton.ControlPermissions.SecurityGroup = "Jobs"

        ' Every filter input sets IsFilter True, a Height of 23 and a Name equal to its own field
        ' name, and is followed by a white-captioned label of its own.
        ClientIDFilterComboBox = New Controls.ComboBoxes.ComboBox() _
        With {
            .Name = "ClientIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        ' Filter inputs set DesignPermissionType rather than SecurityGroup, unlike the tabs and
        ' the Add Job button.
        ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DataView

        ' Each filter label copies its input's DesignPermissionType, so a label and its input
        ' always share a permission type.
        ClientIDFilterComboBox_Label = New Controls.Labels.Label() _
        With {
            .ForeColor = Color.White,
            .Caption = "Client:"
        }
        ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DataView

        ' Same pattern as the client combo box; this constructor fills neither combo box with
        ' items.
        ClientContactIDFilterComboBox = New Controls.ComboBoxes.ComboBox() _
        With {
            .Name = "ClientContactIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        ClientContactIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DataView

        ClientContactIDFilterComboBox_Label = New Controls.Labels.Label() _
        With {
            .ForeColor = Color.White,
            .Caption = "Contact:"
        }
        ClientContactIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DataView

        ' A whole-number filter: the range ±2,000,000,000 sits inside Integer's ±2,147,483,647, so
        ' any value the box accepts fits the type. "d0" formats a plain integer without zero
        ' padding, so 42 shows as "42".
        JobNoFilterTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Integer)() _
        With {
            .Name = "JobNoFilterTextBox",
            .FormatString = "d0",
            .MinValue = -2000000000,
            .MaxValue = 2000000000,
            .IsFilter = True,
            .Height = 23
        }
        JobNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.DataView

        JobNoFilterTextBox_Label = New Controls.Labels.Label() _
        With {
            .ForeColor = Color.White,
            .Caption = "Job No:"
        }
        JobNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DataView

        ' Another filter combo box created empty, with the same IsFilter, Height and Name pattern
        ' as the others.
        JobByUIDFilterComboBox = New Controls.ComboBoxes.ComboBox() _
        With {
            .Name = "JobByUIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        JobByUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DataView

        JobByUIDFilterComboBox_Label = New Controls.Labels.Label() _
        With {
            .ForeColor = Color.White,
            .Caption = "Job By:"
        }
        JobByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DataView

        ' Combo-box filter for job status, built the same way as the client and contact filters.
        JobStatusIDFilterComboBox = New Controls.ComboBoxes.ComboBox() _
        With {
            .Name = "JobStatusIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        JobStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DataView

        JobStatusIDFilterComboBox_Label = New Controls.Labels.Label() _
        With {
            .ForeColor = Color.White,
            .Caption = "Job Status:"
        }
        JobStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DataView

        ' The quote filter differs from the others: it is a free-text box paired with a ">>"
        ' button, and both it and its label use DataEntry instead of DataView.
        QuoteIDFilterSelector = New Controls.TextBoxes.NonMaskedTextBox() _
        With {
            .Name = "QuoteIDFilterSelector",
            .IsFilter = True,
            .Height = 23
        }
        ' DataEntry here, while every other filter input in this constructor uses DataView.
        QuoteIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.DataEntry

        QuoteIDFilterSelector_Label = New Controls.Labels.Label() _
        With {
            .ForeColor = Color.White,
            .Caption = "Quote:"
        }
        ' Kept at DataEntry to match its text box, so the label and the box share a permission
        ' type.
        QuoteIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.DataEntry

        ' The button gets only its caption: no Name, no Height and no permission settings, unlike
        ' the other buttons in this constructor.
        QuoteIDFilterSelector_Button = New Controls.Buttons.Button() _
        With {
            .Caption = ">>"
        }

        ' Free-text filters use NonMaskedTextBox, which takes no format string or range.
        ChassisNoFilterTextBox = New Controls.TextBoxes.NonMaskedTextBox() _
        With {
            .Name = "ChassisNoFilterTextBox",
            .IsFilter = True,
            .Height = 23
        }
        ChassisNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.DataView

        ChassisNoFilterTextBox_Label = New Controls.Labels.Label() _
        With {
            .ForeColor = Color.White,
            .Caption = "Chassis No:"
        }
        ChassisNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DataView

        ' Same non-masked text filter pattern as Chassis No.
        PORefFilterTextBox = New Controls.TextBoxes.NonMaskedTextBox() _
        With {
            .Name = "PORefFilterTextBox",
            .IsFilter = True,
            .Height = 23
        }
        PORefFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.DataView

        PORefFilterTextBox_Label = New Controls.Labels.Label() _
        With {
            .ForeColor = Color.White,
            .Caption = "PO Ref:"
        }
        PORefFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DataView

        ' Uses the same wide ±2,000,000,000 range and "d0" format as Job No, so the control itself
        ' does not limit the input to a plausible year.
        ProductionYearFilterTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Integer)() _
        With {
            .Name = "ProductionYearFilterTextBox",
            .FormatString = "d0",
            .MinValue = -2000000000,
            .MaxValue = 2000000000,
            .IsFilter = True,
            .Height = 23
        }
        ProductionYearFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.DataView

        ProductionYearFilterTextBox_Label = New Controls.Labels.Label() _
        With {
            .ForeColor = Color.White,
            .Caption = "Production Year:"
        }
        ProductionYearFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DataView

        ' Combo-box filter built the same way as the other ID filters.
        CabTypeIDFilterComboBox = New Controls.ComboBoxes.ComboBox() _
        With {
            .Name = "CabTypeIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        CabTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DataView

        CabTypeIDFilterComboBox_Label = New Controls.Labels.Label() _
        With {
            .ForeColor = Color.White,
            .Caption = "Cab Type:"
        }
        CabTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DataView

        ' Combo-box filter built the same way as the other ID filters.
        BuildTypeIDFilterComboBox = New Controls.ComboBoxes.ComboBox() _
        With {
            .Name = "BuildTypeIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        BuildTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DataView

        BuildTypeIDFilterComboBox_Label = New Controls.Labels.Label() _
        With {
            .ForeColor = Color.White,
            .Caption = "Build Type:"
        }
        BuildTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DataView

        ' The field name says EndClient while the label shows "End User"; the grid column for
        ' EndClientName uses the same "End User" caption.
        EndClientIDFilterComboBox = New Controls.ComboBoxes.ComboBox() _
        With {
            .Name = "EndClientIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        EndClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DataView

        EndClientIDFilterComboBox_Label = New Controls.Labels.Label() _
        With {
            .ForeColor = Color.White,
            .Caption = "End User:"
        }
        EndClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DataView

        ' Date filters show day-first dates through "dd/MM/yyyy". CDate parses its string with the
        ' current culture, but "01/01/2000" has 01 as both day and month, so the bound is the
        ' first of January in either order; the same holds for the 2050 maximum.
        StartDateFromFilterDatePicker = New Controls.DateTimePickers.DatePicker() _
        With {
            .Name = "StartDateFromFilterDatePicker",
            .FormatString = "dd/MM/yyyy",
            .MinValue = CDate("01/01/2000"),
            .MaxValue = CDate("01/01/2050"),
            .IsFilter = True,
            .Height = 23
        }
        StartDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.DataView

        StartDateFromFilterDatePicker_Label = New Controls.Labels.Label() _
        With {
            .ForeColor = Color.White,
            .Caption = "Start Date From:"
        }
        StartDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.DataView

        ' Paired with the From picker above; nothing in this constructor makes From come before
        ' To.
        StartDateToFilterDatePicker = New Controls.DateTimePickers.DatePicker() _
        With {
            .Name = "StartDateToFilterDatePicker",
            .FormatString = "dd/MM/yyyy",
            .MinValue = CDate("01/01/2000"),
            .MaxValue = CDate("01/01/2050"),
            .IsFilter = True,
            .Height = 23
        }
        StartDateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.DataView

        StartDateToFilterDatePicker_Label = New Controls.Labels.Label() _
        With {
            .ForeColor = Color.White,
            .Caption = "Start Date To:"
        }
        StartDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.DataView

        ' The completion range repeats the start range's format, bounds and Height.
        CompletionDateFromFilterDatePicker = New Controls.DateTimePickers.DatePicker() _
        With {
            .Name = "CompletionDateFromFilterDatePicker",
            .FormatString = "dd/MM/yyyy",
            .MinValue = CDate("01/01/2000"),
            .MaxValue = CDate("01/01/2050"),
            .IsFilter = True,
            .Height = 23
        }
        CompletionDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.DataView

        CompletionDateFromFilterDatePicker_Label = New Controls.Labels.Label() _
        With {
            .ForeColor = Color.White,
            .Caption = "Completion Date From:"
        }
        CompletionDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.DataView

        ' Closes the completion date range; as with the start dates, no ordering between From and
        ' To is set here.
        CompletionDateToFilterDatePicker = New Controls.DateTimePickers.DatePicker() _
        With {
            .Name = "CompletionDateToFilterDatePicker",
            .FormatString = "dd/MM/yyyy",
            .MinValue = CDate("01/01/2000"),
            .MaxValue = CDate("01/01/2050"),
            .IsFilter = True,
            .Height = 23
        }
        CompletionDateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.DataView

        CompletionDateToFilterDatePicker_Label = New Controls.Labels.Label() _
        With {
            .ForeColor = Color.White,
            .Caption = "Completion Date To:"
        }
        CompletionDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.DataView

        ' A second whole-number filter with the same ±2,000,000,000 range and "d0" format as Job
        ' No.
        QuoteNoFilterTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Integer)() _
        With {
            .Name = "QuoteNoFilterTextBox",
            .FormatString = "d0",
            .MinValue = -2000000000,
            .MaxValue = 2000000000,
            .IsFilter = True,
            .Height = 23
        }
        QuoteNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.DataView

        QuoteNoFilterTextBox_Label = New Controls.Labels.Label() _
        With {
            .ForeColor = Color.White,
            .Caption = "Quote No:"
        }
        QuoteNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DataView



        'Define Columns
        Grid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID",
            Grids.ColumnType.GridText,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' These bookkeeping columns share one pattern: GridText type, no caption, no width, no
        ' pin, BuiltIn permission and no security group, and they use literal names rather than
        ' Silos.Job_List.Fields constants.
        Grid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED",
            Grids.ColumnType.GridText,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Same bookkeeping pattern as COLUMN_HASCHANGED.
        Grid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED",
            Grids.ColumnType.GridText,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Same bookkeeping pattern as the columns above.
        Grid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG",
            Grids.ColumnType.GridText,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The only bookkeeping column with a width (21) and a pin (Left); the rest leave both
        ' unset.
        Grid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON",
            Grids.ColumnType.GridText,
            Nothing,
            21,
            WinControls.UI.PinnedColumnPosition.Left,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Same bookkeeping pattern as the columns before COLUMN_ERRORBUTTON.
        Grid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT",
            Grids.ColumnType.GridText,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' From here, data columns take their names from Silos.Job_List.Fields constants, which
        ' ties each column to that field name. The ID columns use GridNumericUpDown with BuiltIn
        ' permission and no caption, the same settings as the bookkeeping columns.
        Grid_Columns.BuildTypeID = New Grids.GridColumn(Silos.Job_List.Fields.BUILDTYPEID,
            Grids.ColumnType.GridNumericUpDown,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Same ID column pattern as BuildTypeID.
        Grid_Columns.CabTypeID = New Grids.GridColumn(Silos.Job_List.Fields.CABTYPEID,
            Grids.ColumnType.GridNumericUpDown,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Same ID column pattern as BuildTypeID.
        Grid_Columns.ClientContactID = New Grids.GridColumn(Silos.Job_List.Fields.CLIENTCONTACTID,
            Grids.ColumnType.GridNumericUpDown,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The numeric client ID column; the text ClientName column later is the one with a
        ' caption.
        Grid_Columns.ClientID = New Grids.GridColumn(Silos.Job_List.Fields.CLIENTID,
            Grids.ColumnType.GridNumericUpDown,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Numeric ID column; EndClientName further down carries the caption "End User".
        Grid_Columns.EndClientID = New Grids.GridColumn(Silos.Job_List.Fields.ENDCLIENTID,
            Grids.ColumnType.GridNumericUpDown,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The only BuiltIn column that uses GridCheckBox, because the field it shows is a flag.
        Grid_Columns.IsActive = New Grids.GridColumn(Silos.Job_List.Fields.ISACTIVE,
            Grids.ColumnType.GridCheckBox,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Same ID column pattern as the others.
        Grid_Columns.JobByUID = New Grids.GridColumn(Silos.Job_List.Fields.JOBBYUID,
            Grids.ColumnType.GridNumericUpDown,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' JobID is also the key field passed to the Grid constructor right after the last column.
        Grid_Columns.JobID = New Grids.GridColumn(Silos.Job_List.Fields.JOBID,
            Grids.ColumnType.GridNumericUpDown,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The numeric status column; JobStatusName, pinned right, is the captioned one.
        Grid_Columns.JobStatusID = New Grids.GridColumn(Silos.Job_List.Fields.JOBSTATUSID,
            Grids.ColumnType.GridNumericUpDown,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Numeric column for the field the Production Year filter targets; it has no caption here.
        Grid_Columns.ProductionYear = New Grids.GridColumn(Silos.Job_List.Fields.PRODUCTIONYEAR,
            Grids.ColumnType.GridNumericUpDown,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Same ID column pattern as the others.
        Grid_Columns.QuoteID = New Grids.GridColumn(Silos.Job_List.Fields.QUOTEID,
            Grids.ColumnType.GridNumericUpDown,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Numeric quote number column with no caption; QuoteNoText below carries the "Quote No"
        ' caption.
        Grid_Columns.QuoteNo = New Grids.GridColumn(Silos.Job_List.Fields.QUOTENO,
            Grids.ColumnType.GridNumericUpDown,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Same ID column pattern as the other BuiltIn numeric columns.
        Grid_Columns.TrafficLightID = New Grids.GridColumn(Silos.Job_List.Fields.TRAFFICLIGHTID,
            Grids.ColumnType.GridNumericUpDown,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' A BuiltIn text column, with no caption or width.
        Grid_Columns.ManufacturerName = New Grids.GridColumn(Silos.Job_List.Fields.MANUFACTURERNAME,
            Grids.ColumnType.GridText,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Same uncaptioned BuiltIn text pattern as ManufacturerName.
        Grid_Columns.VehicleModelName = New Grids.GridColumn(Silos.Job_List.Fields.VEHICLEMODELNAME,
            Grids.ColumnType.GridText,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The first captioned column: width 60, pinned Left, right-aligned for numbers, DataEntry
        ' permission and group "Jobs". The last arguments are "#################" and "d0", so a
        ' job number shows as a plain integer.
        Grid_Columns.JobNo = New Grids.GridColumn(Silos.Job_List.Fields.JOBNO,
            Grids.ColumnType.GridNumericUpDown,
            "Job No",
            60,
            WinControls.UI.PinnedColumnPosition.Left,
            PermissionType.DataEntry,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Jobs",
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleRight,
            Nothing, Nothing, Nothing, "#################", "d0", Nothing)

        ' Pinned Left with JobNo. Its 100 sits in the argument position where the non-text columns
        ' pass Nothing; EndClientName (25), ChassisNo (50), QuoteNoText (21), PORef (50) and
        ' JobStatusName (25) fill the same position.
        Grid_Columns.ClientName = New Grids.GridColumn(Silos.Job_List.Fields.CLIENTNAME,
            Grids.ColumnType.GridText,
            "Client",
            Nothing,
            WinControls.UI.PinnedColumnPosition.Left,
            PermissionType.DataEntry,
            False, False, False, False,
            100, Nothing, Nothing, "Jobs",
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' A GridSeparator five wide, pinned Left like JobNo and ClientName. Its literal numbered
        ' name means it has no matching Silos field constant.
        Grid_Columns.PostSeparator23571 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator23571",
            Grids.ColumnType.GridSeparator,
            Nothing,
            5,
            WinControls.UI.PinnedColumnPosition.Left,
            PermissionType.DataEntry,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Not pinned; uses the same 25 in the text-column argument position as JobStatusName.
        Grid_Columns.EndClientName = New Grids.GridColumn(Silos.Job_List.Fields.ENDCLIENTNAME,
            Grids.ColumnType.GridText,
            "End User",
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.DataEntry,
            False, False, False, False,
            25, Nothing, Nothing, "Jobs",
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' vbCrLf splits the header into two lines, "Vehicle" and "On Site?", so the 60-wide column
        ' can fit the caption. The check box is centred.
        Grid_Columns.IsVehicleOnSite = New Grids.GridColumn(Silos.Job_List.Fields.ISVEHICLEONSITE,
            Grids.ColumnType.GridCheckBox,
            "Vehicle" & vbCrLf & "On Site?",
            60,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.DataEntry,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Jobs",
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleCenter,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Captioned text column with 50 in the position ClientName fills with 100.
        Grid_Columns.ChassisNo = New Grids.GridColumn(Silos.Job_List.Fields.CHASSISNO,
            Grids.ColumnType.GridText,
            "Chassis No",
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.DataEntry,
            False, False, False, False,
            50, Nothing, Nothing, "Jobs",
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Defined as BuiltIn text with no caption, unlike StartDate, which gets a date format.
        Grid_Columns.AddedDateTime = New Grids.GridColumn(Silos.Job_List.Fields.ADDEDDATETIME,
            Grids.ColumnType.GridText,
            Nothing,
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.BuiltIn,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Declared as GridText yet given "dd MMM yyyy" in two format positions, so it displays
        ' day, abbreviated month name and four-digit year, centred in a 90-wide column.
        Grid_Columns.StartDate = New Grids.GridColumn(Silos.Job_List.Fields.STARTDATE,
            Grids.ColumnType.GridText,
            "Start Date",
            90,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.DataEntry,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Jobs",
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleCenter,
            Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)

        ' The captioned, text form of the quote number, shown beside the uncaptioned numeric
        ' QuoteNo.
        Grid_Columns.QuoteNoText = New Grids.GridColumn(Silos.Job_List.Fields.QUOTENOTEXT,
            Grids.ColumnType.GridText,
            "Quote No",
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.DataEntry,
            False, False, False, False,
            21, Nothing, Nothing, "Jobs",
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Sums the column with ColumnSummaryType.Sum, and "c2" formats the total and cells as
        ' currency with two decimals in the current culture. The header breaks over two lines with
        ' vbCrLf.
        Grid_Columns.QuotePrice = New Grids.GridColumn(Silos.Job_List.Fields.QUOTEPRICE,
            Grids.ColumnType.GridNumericUpDown,
            "Quote" & vbCrLf & "Price",
            90,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.DataEntry,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Jobs",
            Grids.ColumnSummaryType.Sum, "c2",
            False, Nothing,
            ContentAlignment.MiddleRight,
            Nothing, Nothing, Nothing, "c2", "c2", Nothing)

        ' Same Sum and "c2" settings as QuotePrice, so the quote total and the current price total
        ' can be compared side by side.
        Grid_Columns.JobPrice = New Grids.GridColumn(Silos.Job_List.Fields.JOBPRICE,
            Grids.ColumnType.GridNumericUpDown,
            "Current" & vbCrLf & "Price",
            90,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.DataEntry,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Jobs",
            Grids.ColumnSummaryType.Sum, "c2",
            False, Nothing,
            ContentAlignment.MiddleRight,
            Nothing, Nothing, Nothing, "c2", "c2", Nothing)

        ' Captioned text column with 50 in the text-column argument position, the same as
        ' ChassisNo.
        Grid_Columns.PORef = New Grids.GridColumn(Silos.Job_List.Fields.POREF,
            Grids.ColumnType.GridText,
            "PO Ref",
            Nothing,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.DataEntry,
            False, False, False, False,
            50, Nothing, Nothing, "Jobs",
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' One of three 60-wide centred check box columns with two-line headers built from vbCrLf.
        Grid_Columns.HasAvailableStock = New Grids.GridColumn(Silos.Job_List.Fields.HASAVAILABLESTOCK,
            Grids.ColumnType.GridCheckBox,
            "Available" & vbCrLf & "Stock?",
            60,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.DataEntry,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Jobs",
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleCenter,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Same check box layout as HasAvailableStock.
        Grid_Columns.HasPurchaseStock = New Grids.GridColumn(Silos.Job_List.Fields.HASPURCHASESTOCK,
            Grids.ColumnType.GridCheckBox,
            "Pending" & vbCrLf & "Purchases?",
            60,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.DataEntry,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Jobs",
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleCenter,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Same check box layout as the two stock columns.
        Grid_Columns.HasOpenProductionList = New Grids.GridColumn(Silos.Job_List.Fields.HASOPENPRODUCTIONLIST,
            Grids.ColumnType.GridCheckBox,
            "Open" & vbCrLf & "Prod List?",
            60,
            WinControls.UI.PinnedColumnPosition.None,
            PermissionType.DataEntry,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Jobs",
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleCenter,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The separator for the right-pinned block, mirroring PostSeparator on the left: five wide
        ' and pinned Right, ahead of the status and button columns.
        Grid_Columns.PreSeparator23580 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PreSeparator23580",
            Grids.ColumnType.GridSeparator,
            Nothing,
            5,
            WinControls.UI.PinnedColumnPosition.Right,
            PermissionType.DataEntry,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Pinned Right, so the status stays in view next to the row buttons.
        Grid_Columns.JobStatusName = New Grids.GridColumn(Silos.Job_List.Fields.JOBSTATUSNAME,
            Grids.ColumnType.GridText,
            "Job Status",
            Nothing,
            WinControls.UI.PinnedColumnPosition.Right,
            PermissionType.DataEntry,
            False, False, False, False,
            25, Nothing, Nothing, "Jobs",
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' A button column with DataView permission and the group "Bill of Materials" rather than
        ' "Jobs". Its second boolean is True where EditJobButton sets the first, and its name is a
        ' literal string rather than a Silos field constant.
        Grid_Columns.ViewJobProductButton = New Grids.GridColumn("GRID_VIEWJOBPRODUCTBUTTON",
            Grids.ColumnType.GridButton,
            "View BOM >>",
            87,
            WinControls.UI.PinnedColumnPosition.Right,
            PermissionType.DataView,
            False, True, False, False,
            Nothing, Nothing, Nothing, "Bill of Materials",
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The last column assigned. The grid built next uses JobID as its key field and "Jobs" as
        ' its group, and it is built only after every Grid_Columns member above has been set.
        Grid_Columns.EditJobButton = New Grids.GridColumn("GRID_EDITJOBBUTTON",
            Grids.ColumnType.GridButton,
            ">>",
            28,
            WinControls.UI.PinnedColumnPosition.Right,
            PermissionType.DataView,
            True, False, False, False,
            Nothing, Nothing, Nothing, "Jobs",
            Grids.ColumnSummaryType.None, Nothing,
            False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        'Define Grid
        Grid = New Grids.Grid("Grid",
            GetType(Grid_Columns),
            Silos.Job_List.Fields.JOBID,
            PermissionType.DataView,
            False, False, True, False, True, False,
            "Jobs",
            False, Nothing, Nothing, Nothing, False, False)

        ' The tab list order, GridTab then ReportTab, sets the tab order, and "Grid" names GridTab
        ' as the selected tab through its Name.
        Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip _
           (New List(Of RalnoRo.WinForms.Layout.Tabs.Tab) _
            From {GridTab, ReportTab}, "Grid")

        ' Runs last because it needs the finished TabStrip and the configuration stored at the
        ' start of this constructor.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

#End Region
End Class

End Namespace
