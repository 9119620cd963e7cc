' Builds every control and grid column that the error log list screen uses, all inside one
' constructor. The constructor stores the configuration, then creates the header labels, filter
' panel buttons and labels, and the filter inputs on the single grid tab. Next it assigns the
' shared column definitions in Grid_Columns and creates the Grid from that structure's type.
' Finally it builds the TabStrip and attaches custom key handlers using the stored configuration.
' The column properties are Shared, so each new instance reassigns the same column slots, and
' every instance sees the most recently built set.
Imports ErrorLogFields = ZALRONOR.Common.DAL.Silos.ErrorLog.Fields
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security

Namespace ErrorLog.List
''' <summary>
''' Holds the screen's controls as public properties. Controls required by IFields sit in the first
''' region, and screen-specific filters, tabs and the grid sit in the second.
''' </summary>
Public Class Fields
    Implements IFields

#Region " IFields Declarations"

    ''' <summary>
    ''' Header labels are styled in the constructor. The subtitle label gets only a font and a
    ''' colour there, with no caption.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Filter panel buttons and labels are required by IFields. All four buttons are given the same
    ''' height of 29 in the constructor.
    ''' </summary>
    Public Property FilterPanelClearButton As Button Implements IFields.FilterPanelClearButton
    Public Property FilterPanelFilterButton As Button Implements IFields.FilterPanelFilterButton
    Public Property FilterPanelExpandedFilterLabel As Label Implements IFields.FilterPanelExpandedFilterLabel
    Public Property FilterPanelCollapsedFilterLabel As Label Implements IFields.FilterPanelCollapsedFilterLabel
    Public Property FilterPanelCollapseButton As Button Implements IFields.FilterPanelCollapseButton
    Public Property FilterPanelExpandButton As Button Implements IFields.FilterPanelExpandButton
    ''' <summary>
    ''' Starts with an empty caption and uses a bold 8-point font in a yellow tone.
    ''' </summary>
    Public Property Filter_ValidationLabel As Label Implements IFields.Filter_ValidationLabel

    ''' <summary>
    ''' A nullable Integer that defaults to 773 on every instance. The constructor does not change
    ''' it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 773 Implements IFields.AppScreenID

#End Region

#Region " Declarations "

    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    ''' <summary>
    ''' Each filter input is paired with a matching _Label property holding its caption. Both
    ''' members of each pair are created together in the constructor.
    ''' </summary>
    Public Property ErrorTypeIDFilterComboBox As ComboBox
    Public Property ErrorTypeIDFilterComboBox_Label As Label
    ''' <summary>
    ''' Integer-typed masked box, so the filter value is a whole number within the range set in the
    ''' constructor.
    ''' </summary>
    Public Property ErrorNoFilterTextBox As MaskedNumericTextBox(Of Integer)
    Public Property ErrorNoFilterTextBox_Label As Label
    Public Property UserNameFilterTextBox As NonMaskedTextBox
    Public Property UserNameFilterTextBox_Label As Label
    Public Property WebUserNameFilterTextBox As NonMaskedTextBox
    Public Property WebUserNameFilterTextBox_Label As Label
    Public Property MajorVersionFilterTextBox As MaskedNumericTextBox(Of Integer)
    Public Property MajorVersionFilterTextBox_Label As Label
    Public Property MinorVersionFilterTextBox As MaskedNumericTextBox(Of Integer)
    Public Property MinorVersionFilterTextBox_Label As Label
    ''' <summary>
    ''' A From/To pair of date filters. Nothing in this class checks that From is not later than To.
    ''' </summary>
    Public Property DateFromFilterDatePicker As DatePicker
    Public Property DateFromFilterDatePicker_Label As Label
    Public Property DateToFilterDatePicker As DatePicker
    Public Property DateToFilterDatePicker_Label As Label
    Public Property IsErrorFilterCheckBox As CheckBox
    Public Property IsErrorFilterCheckBox_Label As Label
    Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
    Public Property DBSearchTextFilterTextBox_Label As Label

    ''' <summary>
    ''' Created after the column definitions, because its constructor receives the Grid_Columns
    ''' type.
    ''' </summary>
    Public Property Grid As Grid

#End Region

#Region " Construction "

    ''' <summary>
    ''' _cfg is assigned first because the last step, Tabs.UseCustomKeyHandlers, reads it. Moving
    ''' that assignment below the tab setup would pass Nothing to the handler setup.
    ''' </summary>
    Sub New(configuration As Configuration)
        _cfg = configuration

        ' HEADER PANEL 
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False), .ForeColor = Drawing.Color.White, .Caption = "Error Log"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False), .ForeColor = Drawing.Color.Yellow}
        ' The caption is read from WFSV.CurrentUser once, at construction, giving for example
        ' "DisplayName - UserRole". It does not follow later changes to the current user. AutoSize
        ' is off so the TopRight alignment has a fixed box to align within.
        HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False), .ForeColor = Drawing.Color.White, .TextAlignment = ContentAlignment.TopRight}

        ' FILTER PANEL 
        FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False), .ForeColor = Drawing.Color.White}
        ' Same text and font as the expanded label, but drawn vertically so it fits the narrow
        ' collapsed panel.
        FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False), .ForeColor = Drawing.Color.White, .TextOrientation = Orientation.Vertical}
        FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
        ' Filter and Clear share the 29-pixel height with the collapse and expand buttons so the
        ' panel's buttons line up.
        FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
        Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Drawing.Color.FromArgb(255, 247, 91)}
        ' The filter titles and the validation label are marked Hidden for design permissions,
        ' like every filter input below.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Hidden

        ' TAB 1
        GridTab = New Tab With {.Name = "Grid", .Caption = "Error Log"}
        ' The tab, the grid and each visible grid column all name the "System" security group, so
        ' they are governed together.
        GridTab.ControlPermissions.SecurityGroup = "System"
        ' IsFilter marks the control as a filter input. The 23-pixel height is shared by every
        ' filter control on this tab.
        ErrorTypeIDFilterComboBox = New ComboBox With {.Name = "ErrorTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        ErrorTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        ErrorTypeIDFilterComboBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Error Type:"}
        ErrorTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        ' The limits of plus or minus 2,000,000,000 fit inside the Int32 range of about
        ' 2,147,483,647. Format "d0" shows whole numbers without separators, so 1234 displays as
        ' "1234". The version filters below use identical settings.
        ErrorNoFilterTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "ErrorNoFilterTextBox", .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000, .IsFilter = True, .Height = 23}
        ErrorNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        ErrorNoFilterTextBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Error No:"}
        ErrorNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        UserNameFilterTextBox = New NonMaskedTextBox With {.Name = "UserNameFilterTextBox", .IsFilter = True, .Height = 23}
        UserNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        UserNameFilterTextBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Username:"}
        UserNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        WebUserNameFilterTextBox = New NonMaskedTextBox With {.Name = "WebUserNameFilterTextBox", .IsFilter = True, .Height = 23}
        WebUserNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        WebUserNameFilterTextBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Web Username:"}
        WebUserNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        MajorVersionFilterTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "MajorVersionFilterTextBox", .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000, .IsFilter = True, .Height = 23}
        MajorVersionFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        MajorVersionFilterTextBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Major Version:"}
        MajorVersionFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        MinorVersionFilterTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "MinorVersionFilterTextBox", .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000, .IsFilter = True, .Height = 23}
        MinorVersionFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        MinorVersionFilterTextBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Minor Version:"}
        MinorVersionFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        ' CDate parses with the current culture. "01/01/2000" reads as the first of January
        ' whether the culture puts day or month first, so the bounds do not shift between
        ' cultures. The display format is fixed to day/month/year.
        DateFromFilterDatePicker = New DatePicker With {.Name = "DateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/2000"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        DateFromFilterDatePicker_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Error Date From:"}
        DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        ' Uses the same bounds and format as the From picker, so both ends of the range accept the
        ' same dates.
        DateToFilterDatePicker = New DatePicker With {.Name = "DateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/2000"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        DateToFilterDatePicker_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Error Date To:"}
        DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        ' The caption "Errors Only?:" frames the checkbox as a yes/no restriction on the IsError
        ' field.
        IsErrorFilterCheckBox = New CheckBox With {.Name = "IsErrorFilterCheckBox", .IsFilter = True, .Height = 23}
        IsErrorFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        IsErrorFilterCheckBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Errors Only?:"}
        IsErrorFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        ' A free-text filter with no mask, unlike the numeric boxes above.
        DBSearchTextFilterTextBox = New NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
        DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        DBSearchTextFilterTextBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Search:"}
        DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden

        ' GRID COLUMNS
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only housekeeping column with a width (21) and a pinned position (Left). It is still
        ' AlwaysHidden.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' These data columns are bound to ErrorLogFields names and defined as AlwaysHidden. The
        ' grid therefore defines them without displaying them, while readable combined forms such
        ' as FullVersionNo and FullUserName are shown instead.
        Grid_Columns.ErrorLogID = New GridColumn(ErrorLogFields.ERRORLOGID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ErrorTypeID = New GridColumn(ErrorLogFields.ERRORTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Uses the CheckBox column type, matching the boolean IsError field that the "Errors
        ' Only?" filter targets.
        Grid_Columns.IsError = New GridColumn(ErrorLogFields.ISERROR, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.MajorVersion = New GridColumn(ErrorLogFields.MAJORVERSION, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.MinorVersion = New GridColumn(ErrorLogFields.MINORVERSION, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.UserName = New GridColumn(ErrorLogFields.USERNAME, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.WebUserName = New GridColumn(ErrorLogFields.WEBUSERNAME, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The first visible column. It is ReadOnly, 140 pixels wide and centred, with the same "dd
        ' MMM yyyy HH:mm" pattern in both format slots, so the value looks the same in every
        ' format position.
        Grid_Columns.ErrorDateTime = New GridColumn(ErrorLogFields.ERRORDATETIME, ColumnType.Text, "Error Date/Time", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' Leaves the width as Nothing and instead sets the eleventh argument, here 9. The other
        ' visible text columns follow the same pattern with their own values.
        Grid_Columns.FullVersionNo = New GridColumn(ErrorLogFields.FULLVERSIONNO, ColumnType.Text, "Version", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 9, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.FullUserName = New GridColumn(ErrorLogFields.FULLUSERNAME, ColumnType.Text, "Username", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 103, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A right-aligned numeric column, 60 pixels wide. Its two format slots hold different
        ' patterns: a run of digit placeholders and "d0".
        Grid_Columns.ErrorNo = New GridColumn(ErrorLogFields.ERRORNO, ColumnType.Numeric, "Error No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
        Grid_Columns.ErrorTypeName = New GridColumn(ErrorLogFields.ERRORTYPENAME, ColumnType.Text, "Error Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.EventName = New GridColumn(ErrorLogFields.EVENTNAME, ColumnType.Text, "Event", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 255, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Shares the value 103 in the eleventh argument with FullUserName.
        Grid_Columns.ShortErrorText = New GridColumn(ErrorLogFields.SHORTERRORTEXT, ColumnType.Text, "Error Text", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 103, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf splits the header across two lines so it fits the 60-pixel width. Format "n0"
        ' rounds to whole numbers with group separators, so 12345 shows as "12,345" under a
        ' comma-grouping culture.
        Grid_Columns.ExecutionTime = New GridColumn(ErrorLogFields.EXECUTIONTIME, ColumnType.Numeric, "Execution" & vbCrLf & "Time", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' The only Button-type column. It is pinned Right, 28 pixels wide and captioned ">>". It
        ' is the only column whose seventh argument is True, and the only one marked Hidden rather
        ' than AlwaysHidden or ReadOnly.
        Grid_Columns.EditErrorLogButton = New GridColumn("GRID_EDITERRORLOGBUTTON", ColumnType.Button, ">>", 28, PinnedColumnPosition.Right, PermissionType.Hidden, True, False, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' PROMPT FIELDS 
        Grid = New Grid("Grid", GetType(Grid_Columns), ErrorLogFields.ERRORLOGID, PermissionType.Hidden, False, False, False, False, False, False, "System", False, Nothing, Nothing, Nothing, False, False)

        ' TABS
        Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
        ' Needs _cfg, which is why the constructor stores the configuration before anything else.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

#End Region

#Region " Private "

    ''' <summary>
    ''' ReadOnly and set only in the constructor, so the key handlers attached to Tabs and any later
    ''' reader see the same configuration.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " Column definitions "

    ''' <summary>
    ''' Has no instance members, only Shared column properties. The Grid receives this type and not
    ''' an instance, so these shared properties are the only column data it can reach, and every
    ''' Fields instance writes to the same set.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' The COLUMN_ entries come first and are assigned first in the constructor, ahead of the
        ''' data and display columns.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        ''' <summary>
        ''' ErrorLogID is the grid's key field. It and the next five columns stay AlwaysHidden.
        ''' </summary>
        Public Shared Property ErrorLogID As GridColumn
        Public Shared Property ErrorTypeID As GridColumn
        Public Shared Property IsError As GridColumn
        Public Shared Property MajorVersion As GridColumn
        Public Shared Property MinorVersion As GridColumn
        Public Shared Property UserName As GridColumn
        Public Shared Property WebUserName As GridColumn
        ''' <summary>
        ''' Starts the visible, ReadOnly columns in the "System" group.
        ''' </summary>
        Public Shared Property ErrorDateTime As GridColumn
        Public Shared Property FullVersionNo As GridColumn
        Public Shared Property FullUserName As GridColumn
        Public Shared Property ErrorNo As GridColumn
        Public Shared Property ErrorTypeName As GridColumn
        Public Shared Property EventName As GridColumn
        Public Shared Property ShortErrorText As GridColumn
        Public Shared Property ExecutionTime As GridColumn
        ''' <summary>
        ''' The trailing edit button column, pinned Right, so it stays at the row's right edge.
        ''' </summary>
        Public Shared Property EditErrorLogButton As GridColumn
    End Structure

#End Region

End Class
End Namespace
