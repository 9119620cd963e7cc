' Builds the controls for a stocktake list screen: header labels, a collapsible filter panel with
' date-range and unconfirmed-only filters, an add button, and a grid of stocktakes, all exposed
' through IFields properties. All the setup work happens in the constructor, in a fixed order: it
' creates the standalone controls, then fills the Grid_Columns definitions, then builds the Grid
' from that type, and finally wraps the grid tab in a TabStrip. The order matters because the Grid
' is handed only the Grid_Columns type, and the TabStrip is handed the GridTab instance that must
' already exist. Grid_Columns keeps its columns in Shared properties, so they are common to every
' Fields instance and are reassigned each time one is constructed.
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace Stocktake.List

    ''' <summary>
    ''' Holds the screen's control instances as properties; only LocationIDFilter and AppScreenID
    ''' are not set by the constructor, and AppScreenID is the one property not tied to IFields.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Kept only so the constructor can pass it to Tabs.UseCustomKeyHandlers; nothing else in
        ''' the class reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Every property the screen relies on is assigned here, apart from LocationIDFilter, which
        ''' stays Nothing until set from outside.
        ''' </summary>
        Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Stocktakes"}
            HeaderPanelSubTitleLabel = New Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is a snapshot of WFSV.CurrentUser taken at construction, so it is not
            ' refreshed if that user changes later. AutoSize is off so the TopRight alignment
            ' places the text against the label's right edge.
            HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
            FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            ' The collapsed label repeats the expanded label's caption but draws it vertically, so
            ' it fits the narrow strip shown when the filter panel is collapsed.
            FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
            ' As in the usual WinForms text convention, the & comes before the access-key letter:
            ' F for Filter here, L for Clear on the next line, A for Add Stocktake below.
            FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
            ' The caption starts empty, so the label shows nothing until a validation message is
            ' assigned.
            Filter_ValidationLabel = New Label With {.Caption = "", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}
            ' Filter-panel labels and filter inputs get a DesignPermissionType rather than a
            ' SecurityGroup, while the tab, the add button and the visible grid columns are tied
            ' to the "Stocktakes" group instead.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOrWrite
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOrWrite
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOrWrite

            GridTab = New Tab With {.Name = "Grid", .Caption = "Stocktakes"}
            GridTab.ControlPermissions.SecurityGroup = "Stocktakes"

            ' IsDataAction is set only on this button among the standalone controls.
            AddStockTakeButton = New Button With {.Caption = "&Add Stocktake", .Name = "AddStockTake", .Height = 29, .IsDataAction = True}
            AddStockTakeButton.ControlPermissions.SecurityGroup = "Stocktakes"

            ' The day and month in both bounds are 01, so CDate gives the same value whether the
            ' current culture reads day-first or month-first. The display format is day-first
            ' regardless.
            DateFromFilterDatePicker = New DatePicker With {.Name = "DateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/2000"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadOrWrite
            DateFromFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "From Date:"}
            DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOrWrite
            DateToFilterDatePicker = New DatePicker With {.Name = "DateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/2000"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadOrWrite
            DateToFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "To Date:"}
            DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOrWrite
            ' IsFilter is set on the two date pickers and this check box, the three inputs whose
            ' values can narrow the list.
            IsUnconfirmedFilterCheckBox = New CheckBox With {.Name = "IsUnconfirmedFilterCheckBox", .IsFilter = True, .Height = 23}
            IsUnconfirmedFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOrWrite
            ' vbCrLf splits the caption over two lines so the long question fits beside the check
            ' box.
            IsUnconfirmedFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Show unconfirmed stocktakes" & vbCrLf & "only?:"}
            IsUnconfirmedFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOrWrite

            ' These six bookkeeping columns use literal names rather than StockTake_List.Fields
            ' names and are all PermissionType.Hidden. COLUMN_ERRORBUTTON is the only one given a
            ' number in the fourth argument (21) and pinned left.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBoxColumn, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' IsUnconfirmed, LocationID, StocktakeID and TrafficLightID are hidden but still
            ' defined, so their fields are part of the grid's column set without being shown.
            Grid_Columns.IsUnconfirmed = New GridColumn(StockTake_List.Fields.ISUNCONFIRMED, ColumnType.CheckBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LocationID = New GridColumn(StockTake_List.Fields.LOCATIONID, ColumnType.DecimalColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StocktakeID = New GridColumn(StockTake_List.Fields.STOCKTAKEID, ColumnType.DecimalColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(StockTake_List.Fields.TRAFFICLIGHTID, ColumnType.DecimalColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' "n0" is the .NET numeric format with group separators and no decimals, so a value of
            ' 1234 shows as 1,234 under a culture that uses commas. The vbCrLf gives a two-line
            ' header.
            Grid_Columns.StocktakeNo = New GridColumn(StockTake_List.Fields.STOCKTAKENO, ColumnType.DecimalColumn, "Stocktake" & vbCrLf & "No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stocktakes", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Grid_Columns.StockTakeTypeName = New GridColumn(StockTake_List.Fields.STOCKTAKETYPENAME, ColumnType.TextBoxColumn, "Stocktake Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Stocktakes", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' "dd MMM yyyy HH:mm" shows a two-digit day, an abbreviated month name, a four-digit
            ' year and a 24-hour time. The confirmed-date column below uses the same format, width
            ' and centring.
            Grid_Columns.AddedDateTime = New GridColumn(StockTake_List.Fields.ADDEDDATETIME, ColumnType.TextBoxColumn, "Stocktake Date", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stocktakes", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
            Grid_Columns.AddedByUserDisplayName = New GridColumn(StockTake_List.Fields.ADDEDBYUSERDISPLAYNAME, ColumnType.TextBoxColumn, "Added By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Stocktakes", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ConfirmedDateTime = New GridColumn(StockTake_List.Fields.CONFIRMEDDATETIME, ColumnType.TextBoxColumn, "Confirmed Date", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stocktakes", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
            Grid_Columns.ConfirmedByUserDisplayName = New GridColumn(StockTake_List.Fields.CONFIRMEDBYUSERDISPLAYNAME, ColumnType.TextBoxColumn, "Confirmed By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Stocktakes", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only visible column with PermissionType.ReadOrWrite and a ButtonColumn type,
            ' pinned right so it stays in view while the other columns scroll. Its name is a
            ' literal, not a StockTake_List field.
            Grid_Columns.EditStockTakeButton = New GridColumn("GRID_EDITSTOCKTAKEBUTTON", ColumnType.ButtonColumn, "Items >>", 67, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOrWrite, True, False, False, False, Nothing, Nothing, Nothing, "Stocktakes", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Must come after every Grid_Columns assignment above, because the grid receives only
            ' the type. The third argument is the same field name used by the hidden StocktakeID
            ' column.
            Grid = New Grid("Grid", GetType(Grid_Columns), StockTake_List.Fields.STOCKTAKEID, PermissionType.ReadOrWrite, False, False, True, False, False, False, "Stocktakes", False, Nothing, Nothing, Nothing, False, False)

            ' The strip holds the single GridTab. The "Grid" argument matches that tab's Name, and
            ' key handling is then configured from the stored configuration.
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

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
        ''' Not part of IFields. It defaults to a fixed value and is nullable, so a caller can clear
        ''' it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 2281

        Public Property Tabs As TabStrip Implements IFields.Tabs

        Public Property GridTab As Tab Implements IFields.GridTab
        Public Property AddStockTakeButton As Button Implements IFields.AddStockTakeButton
        Public Property DateFromFilterDatePicker As DatePicker Implements IFields.DateFromFilterDatePicker
        Public Property DateFromFilterDatePicker_Label As Label Implements IFields.DateFromFilterDatePicker_Label
        Public Property DateToFilterDatePicker As DatePicker Implements IFields.DateToFilterDatePicker
        Public Property DateToFilterDatePicker_Label As Label Implements IFields.DateToFilterDatePicker_Label
        Public Property IsUnconfirmedFilterCheckBox As CheckBox Implements IFields.IsUnconfirmedFilterCheckBox
        Public Property IsUnconfirmedFilterCheckBox_Label As Label Implements IFields.IsUnconfirmedFilterCheckBox_Label

        ''' <summary>
        ''' Never assigned in this class, so it starts as Nothing.
        ''' </summary>
        Public Property LocationIDFilter As Integer? Implements IFields.LocationIDFilter

        ''' <summary>
        ''' Declared as Friend so only this assembly can reach the columns. Because its properties
        ''' are Shared, the columns belong to the type rather than to a Fields instance, and each
        ''' new Fields overwrites them.
        ''' </summary>
        Friend Structure Grid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property IsUnconfirmed As GridColumn
            Public Shared Property LocationID As GridColumn
            Public Shared Property StocktakeID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property StocktakeNo As GridColumn
            Public Shared Property StockTakeTypeName As GridColumn
            Public Shared Property AddedDateTime As GridColumn
            Public Shared Property AddedByUserDisplayName As GridColumn
            Public Shared Property ConfirmedDateTime As GridColumn
            Public Shared Property ConfirmedByUserDisplayName As GridColumn
            Public Shared Property EditStockTakeButton As GridColumn

        End Structure

        ''' <summary>
        ''' Declared after the Grid_Columns structure but assigned in the constructor only once all
        ''' the columns exist.
        ''' </summary>
        Public Property Grid As Grid Implements IFields.Grid

    End Class

End Namespace
