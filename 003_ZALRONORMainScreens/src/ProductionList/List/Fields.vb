' Builds the controls, grid columns and grid for a filterable list of production pick lists, and
' exposes them through IFields properties. The constructor does all of the work in one pass. It
' creates the header labels, the filter panel buttons and the filter inputs, then assigns every
' grid column to a Shared property of Grid_Columns. It then builds the grid from that structure's
' type and wraps the single grid tab in a tab strip with key handlers taken from the
' configuration. The columns are Shared, so every instance uses one set and the last constructor
' run wins.
Imports DALFields = ZALRONOR.Common.DAL.Silos.ProductionList_List.Fields
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace ProductionList.List
''' <summary>
''' Apart from the constructor, the class holds only auto-implemented properties and one field, so
''' all setup of controls, columns and tabs happens when an instance is created.
''' </summary>
Public Class Fields
    Implements IFields

#Region " ZALRONOR Common Fields "
    ''' <summary>
    ''' Nullable to match the interface, but the constructor sets it to a fixed value, so every
    ''' instance reports the same screen ID unless a caller overwrites it afterwards.
    ''' </summary>
    Public Overloads Property AppScreenID() As Integer? Implements IFields.AppScreenID
#End Region

#Region " Configuration "

    ''' <summary>
    ''' Kept only so it can be passed to Tabs.UseCustomKeyHandlers at the end of the constructor; it
    ''' is assigned before that call, which depends on it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " Screen Fields "
    ''' <summary>
    ''' Steps run in dependency order: labels and buttons, then filter inputs, then grid columns,
    ''' then the grid that is given the column structure, and last the tab strip that wraps GridTab.
    ''' Moving the tab strip above GridTab's creation, or the grid above the column assignments,
    ''' would leave those calls reading unset values.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        MyBase.New()

        ' Set ZALRONOR Common Fields Variables
        AppScreenID = 2292

        ' Set Module Variables
        _cfg = configuration

        ' Define Fields

        ' HeaderPanel Controls
        HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "Production Pick Lists"
        }

        ' Only font and colour are set here; this label gets no caption in the constructor, so it
        ' stays empty until other code assigns one.
        HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow
        }

        ' The caption is built once from the current user's display name and role joined by " - ",
        ' so it reflects the user at construction time and is not refreshed here. AutoSize is off,
        ' so the TopRight alignment places the text against the right edge of whatever size the
        ' layout gives the label.
        HeaderPanelUserInfoLabel = New Label With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }

        ' FilterPanel Controls
        FilterPanelExpandedFilterLabel = New Label With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White
        }

        ' Same caption, font and colour as the expanded label; the only difference is its vertical
        ' text orientation.
        FilterPanelCollapsedFilterLabel = New Label With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .TextOrientation = Orientation.Vertical
        }

        ' All four filter panel buttons use the same height of 29, while the filter inputs below
        ' use 23.
        FilterPanelCollapseButton = New Button With {
            .Caption = "<<",
            .Height = 29
        }

        FilterPanelExpandButton = New Button With {
            .Caption = ">>",
            .Height = 29
        }

        FilterPanelFilterButton = New Button With {
            .Caption = "&Filter",
            .Height = 29
        }


        FilterPanelClearButton = New Button With {
            .Caption = "C&lear",
            .Height = 29
        }

        ' Starts with an empty caption. Its font and yellow-toned colour set it apart from the
        ' white filter labels.
        Filter_ValidationLabel = New Label With {
            .Caption = "",
            .Font = StyleHelper.GetFont(8, True),
            .ForeColor = Color.FromArgb(255, 247, 91)
        }

        ' Only these three panel labels get a design permission here; the four filter panel
        ' buttons and the header labels are left with whatever their control types default to.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

        ' Tabs
        GridTab = New Tab With {
            .Name = "Grid",
            .Caption = "Production Pick Lists"
        }

        ' The tab's security group is the same "Production List" string that is passed to the grid
        ' and to the visible columns below.
        GridTab.ControlPermissions.SecurityGroup = "Production List"

        ' Filter Fields
        ProductionListTypeIDFilterComboBox = New ComboBox With {
            .Name = "ProductionListTypeIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        ' Each filter input and its label are marked ReadWrite right after creation. The same
        ' pattern repeats for every filter below, so a new filter follows it with both lines.
        ProductionListTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

        ProductionListTypeIDFilterComboBox_Label = New Label With {
            .ForeColor = Color.White,
            .Caption = "Production List Type:"
        }

        ProductionListTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

        ' Like every filter control here, its Name matches the property it is stored in.
        ClientIDFilterComboBox = New ComboBox With {
            .Name = "ClientIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

        ClientIDFilterComboBox_Label = New Label With {
            .ForeColor = Color.White,
            .Caption = "Client:"
        }

        ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

        JobIDFilterComboBox = New ComboBox With {
            .Name = "JobIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        JobIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

        JobIDFilterComboBox_Label = New Label With {
            .ForeColor = Color.White,
            .Caption = "Job:"
        }

        JobIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite


        ' A checkbox rather than a combo. Its label asks for unconfirmed lists only, which matches
        ' the hidden IsUnconfirmed checkbox column defined below.
        IsUnconfirmedFilterCheckBox = New CheckBox With {
            .Name = "IsUnconfirmedFilterCheckBox",
            .IsFilter = True,
            .Height = 23
        }
        IsUnconfirmedFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

        IsUnconfirmedFilterCheckBox_Label = New Label With {
            .ForeColor = Color.White,
            .Caption = "Show Unconfirmed Only?:"
        }

        IsUnconfirmedFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

        ' The format shows a two-digit day, a two-digit month and a four-digit year, separated by
        ' slashes. The range bounds are written as strings; both use day 01 and month 01, so they
        ' read the same under a day-first or a month-first layout.
        DateFromFilterDatePicker = New DatePicker With {
            .Name = "DateFromFilterDatePicker",
            .FormatString = "dd/MM/yyyy",
            .MinValue = "01/01/2000",
            .MaxValue = "01/01/2050",
            .IsFilter = True,
            .Height = 23
        }
        DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

        DateFromFilterDatePicker_Label = New Label With {
            .ForeColor = Color.White,
            .Caption = "Date From:"
        }

        DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

        ' Configured identically to DateFromFilterDatePicker apart from its name, so a change to
        ' the format or range applies to both.
        DateToFilterDatePicker = New DatePicker With {
            .Name = "DateToFilterDatePicker",
            .FormatString = "dd/MM/yyyy",
            .MinValue = "01/01/2000",
            .MaxValue = "01/01/2050",
            .IsFilter = True,
            .Height = 23
        }
        DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

        DateToFilterDatePicker_Label = New Label With {
            .ForeColor = Color.White,
            .Caption = "Date To:"
        }

        DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

        ' Grid Columns
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The argument list is identical to COLUMN_ISVALID's; only the name string differs, as for
        ' COLUMN_ISDELETED, COLUMN_ERRORFLAG and COLUMN_ERRORTEXT.
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is the only bookkeeping column that passes a value (21) in the fourth argument and
        ' pins to the left; the rest pass Nothing and PinnedColumnPosition.None.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' From here the column names come from the DAL field constants, so they stay in step with
        ' the data layer's names. These ID and flag columns stay Hidden: they carry values without
        ' showing them.
        Grid_Columns.ClientID = New GridColumn(DALFields.CLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' IsPickToProduction and IsReturnToStock are CheckBox columns that the dropdown menu items
        ' receive as their last argument, so they must be assigned before GridDropdownButton.
        Grid_Columns.IsPickToProduction = New GridColumn(DALFields.ISPICKTOPRODUCTION, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsReturnToStock = New GridColumn(DALFields.ISRETURNTOSTOCK, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A hidden CheckBox column that shares its name stem with IsUnconfirmedFilterCheckBox; no
        ' menu item refers to it.
        Grid_Columns.IsUnconfirmed = New GridColumn(DALFields.ISUNCONFIRMED, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.JobID = New GridColumn(DALFields.JOBID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductionListID = New GridColumn(DALFields.PRODUCTIONLISTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductionListTypeID = New GridColumn(DALFields.PRODUCTIONLISTTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New GridColumn(DALFields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Visible columns start here. Each is ReadOnly, has a caption, and carries "Production
        ' List" in the fourteenth argument. They split into two groups. Text columns like this one
        ' pass a number in the eleventh argument (25 here, 100 for client, 131 for job, 30 and 25
        ' further down) and Nothing in the fourth. Fixed columns such as the list number pass a
        ' number in the fourth argument and Nothing in the eleventh.
        Grid_Columns.ProductionListTypeName = New GridColumn(DALFields.PRODUCTIONLISTTYPENAME, ColumnType.Text, "List Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf splits the caption across two lines. "n0" is the standard .NET numeric format
        ' with group separators and no decimals, so 12345 shows as 12,345 under a culture that
        ' uses commas. It is passed in two argument slots, and the column is right-aligned like
        ' the item count.
        Grid_Columns.ProductionListNo = New GridColumn(DALFields.PRODUCTIONLISTNO, ColumnType.Numeric, "Production" & vbCrLf & "List No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' "dd MMM yyyy" shows a two-digit day, the abbreviated month name and a four-digit year,
        ' passed in the same two slots that carry "n0" for the numeric columns.
        Grid_Columns.ProductionDate = New GridColumn(DALFields.PRODUCTIONDATE, ColumnType.Text, "Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        Grid_Columns.ClientName = New GridColumn(DALFields.CLIENTNAME, ColumnType.Text, "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.JobFullName = New GridColumn(DALFields.JOBFULLNAME, ColumnType.Text, "Job", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 131, Nothing, Nothing, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Same layout as ProductionListNo: a two-line caption, width value 60, right alignment and
        ' "n0" formatting.
        Grid_Columns.ProductionListActualItemCount = New GridColumn(DALFields.PRODUCTIONLISTACTUALITEMCOUNT, ColumnType.Numeric, "Total" & vbCrLf & "Items", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.ConfirmedByUserDisplayName = New GridColumn(DALFields.CONFIRMEDBYUSERDISPLAYNAME, ColumnType.Text, "Confirmed By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Adds hours and minutes on a 24-hour clock (HH:mm) to the ProductionDate layout, and is
        ' centred like it.
        Grid_Columns.ConfirmedDateTime = New GridColumn(DALFields.CONFIRMEDDATETIME, ColumnType.Text, "Confirmed Date Time", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        Grid_Columns.LastUpdatedText = New GridColumn(DALFields.LASTUPDATEDTEXT, ColumnType.Text, "Last Updated By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Pinned right and ReadWrite, unlike the ReadOnly data columns, with "Universal Full
        ' Access" where the others pass "Production List". Each of its two menu items passes
        ' "Production List" and one hidden checkbox column as its last argument. Those columns are
        ' read at this point, so they must already be set. The grid built next receives
        ' GetType(Grid_Columns), so every column property is assigned before the grid exists.
        Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing,
            New List(Of DropDownButtonMenuItem) From {
                New DropDownButtonMenuItem("GRID_EDITPRODUCTIONLISTBUTTON", "Production List >>", Nothing, "GridDropdownButton", "Production List", False, False, DropDownButtonMenuItemType.Normal, Nothing, Grid_Columns.IsPickToProduction),
                New DropDownButtonMenuItem("GRID_EDITRETURNTOSTOCKLISTBUTTON", "Return To Stock >>", Nothing, "GridDropdownButton", "Production List", False, False, DropDownButtonMenuItemType.Normal, Nothing, Grid_Columns.IsReturnToStock)
            }, Nothing, Nothing, Nothing)

        ' Grid and GridTab
        Me.Grid = New Grid("Grid", GetType(Grid_Columns), DALFields.PRODUCTIONLISTID, PermissionType.ReadWrite, False, False, True, False, False, False, "Production List", False, Nothing, Nothing, Nothing, False, False)

        ' Define Fields - cont.
        ' Tabs
        Tabs = New TabStrip(New List(Of Tab) From {
            GridTab
        }, "Grid")

        ' Default Key Handlers
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

#Region "#### IFields Interface ####"

    '#### HeaderPanel Controls ####
    Public Property HeaderPanelTitleLabel() As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel() As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel() As Label Implements IFields.HeaderPanelUserInfoLabel

    '#### FilterPanel Controls ####
    Public Property FilterPanelClearButton As Button Implements IFields.FilterPanelClearButton
    Public Property FilterPanelFilterButton As Button Implements IFields.FilterPanelFilterButton
    Public Property FilterPanelExpandedFilterLabel As Label Implements IFields.FilterPanelExpandedFilterLabel
    Public Property FilterPanelCollapsedFilterLabel As Label Implements IFields.FilterPanelCollapsedFilterLabel
    Public Property FilterPanelCollapseButton As Button Implements IFields.FilterPanelCollapseButton
    Public Property FilterPanelExpandButton As Button Implements IFields.FilterPanelExpandButton
    Public Property Filter_ValidationLabel As Label Implements IFields.Filter_ValidationLabel

    ' Tabs and Tabs
    Public Property Tabs() As TabStrip Implements IFields.Tabs
    ''' <summary>
    ''' GridTab is the only tab placed in Tabs, and its Name "Grid" is the same string passed as the
    ''' TabStrip's second argument.
    ''' </summary>
    Public Property GridTab() As Tab Implements IFields.GridTab

#End Region

#End Region

#Region " Screen Controls "

    '#### Filter Controls ####
    Public Property ProductionListTypeIDFilterComboBox() As ComboBox Implements IFields.ProductionListTypeIDFilterComboBox
    ''' <summary>
    ''' Filter controls come in input and label pairs, and the constructor creates each pair
    ''' together.
    ''' </summary>
    Public Property ProductionListTypeIDFilterComboBox_Label() As Label Implements IFields.ProductionListTypeIDFilterComboBox_Label
    Public Property ClientIDFilterComboBox() As ComboBox Implements IFields.ClientIDFilterComboBox
    Public Property ClientIDFilterComboBox_Label() As Label Implements IFields.ClientIDFilterComboBox_Label
    Public Property JobIDFilterComboBox() As ComboBox Implements IFields.JobIDFilterComboBox
    Public Property JobIDFilterComboBox_Label() As Label Implements IFields.JobIDFilterComboBox_Label
    Public Property IsUnconfirmedFilterCheckBox() As CheckBox Implements IFields.IsUnconfirmedFilterCheckBox
    Public Property IsUnconfirmedFilterCheckBox_Label() As Label Implements IFields.IsUnconfirmedFilterCheckBox_Label
    Public Property DateFromFilterDatePicker() As DatePicker Implements IFields.DateFromFilterDatePicker
    Public Property DateFromFilterDatePicker_Label() As Label Implements IFields.DateFromFilterDatePicker_Label
    Public Property DateToFilterDatePicker() As DatePicker Implements IFields.DateToFilterDatePicker
    Public Property DateToFilterDatePicker_Label() As Label Implements IFields.DateToFilterDatePicker_Label

    '#### Grid ####
    Public Property Grid() As Grid Implements IFields.Grid

#End Region

#Region " Grid Columns "

    ''' <summary>
    ''' Used only as a holder of Shared properties: no instance is created here, and its type is
    ''' handed to the grid. Because the properties are Shared, all Fields instances see one set of
    ''' columns. Constructing another Fields replaces the GridColumn objects these properties point
    ''' to.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property ClientID As GridColumn
        Public Shared Property IsPickToProduction As GridColumn
        Public Shared Property IsReturnToStock As GridColumn
        Public Shared Property IsUnconfirmed As GridColumn
        Public Shared Property JobID As GridColumn
        Public Shared Property ProductionListID As GridColumn
        Public Shared Property ProductionListTypeID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property ProductionListTypeName As GridColumn
        Public Shared Property ProductionListNo As GridColumn
        Public Shared Property ProductionDate As GridColumn
        Public Shared Property ClientName As GridColumn
        Public Shared Property JobFullName As GridColumn
        Public Shared Property ProductionListActualItemCount As GridColumn
        Public Shared Property ConfirmedByUserDisplayName As GridColumn
        Public Shared Property ConfirmedDateTime As GridColumn
        Public Shared Property LastUpdatedText As GridColumn
        ''' <summary>
        ''' Assigned last among the columns, because its menu items read IsPickToProduction and
        ''' IsReturnToStock when it is built.
        ''' </summary>
        Public Shared Property GridDropdownButton As GridColumn
    End Structure

#End Region

End Class
End Namespace
