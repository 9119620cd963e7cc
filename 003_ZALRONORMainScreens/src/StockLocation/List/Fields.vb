' Builds every control and grid definition for the stock location list screen, and holds them as
' properties for the rest of the screen to use. The constructor does all the work in one pass:
' header and filter labels and buttons, the single grid tab with its save and cancel buttons, the
' grid column definitions, the grid itself, and finally the tab strip wrapping the tab. Column
' definitions are stored in shared properties of a nested structure, so they are state common to
' every instance, and each new instance overwrites them. They are assigned before the grid is
' created, so they already hold values when the grid receives the structure's type.
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Layout.Splitters
Imports ZALRONOR.Common.DAL.Silos

#Region "ZALRONOR.Main.Screens.StockLocation.List namespace"
Namespace StockLocation.List

    ''' <summary>
    ''' Screen Fields class.
    ''' </summary>
    Public Class Fields
        Implements IFields

#Region "Fields"

        ''' <summary>
        ''' The configuration passed to the constructor; in this class it is only read when wiring
        ''' the tab strip's key handlers at the end of the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Common Fields Interfaces"

#Region "Header Panel"

        ''' <summary>
        ''' The three header labels satisfy IFields and are always assigned in the constructor, so
        ''' they are never Nothing once an instance exists.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region "Filter Panel"

        ''' <summary>
        ''' The filter panel controls come in pairs: collapse and expand buttons, and an expanded
        ''' and a collapsed label sharing the caption "Filters".
        ''' </summary>
        Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.FilterPanelClearButton
        Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.FilterPanelFilterButton
        Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.FilterPanelExpandedFilterLabel
        Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.FilterPanelCollapsedFilterLabel
        Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.FilterPanelCollapseButton
        Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.FilterPanelExpandButton

#End Region

        ''' <summary>
        ''' The validation label starts with an empty caption and is styled in the constructor.
        ''' </summary>
        Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.Filter_ValidationLabel

#End Region

        ''' <summary>
        ''' The screen identifier is set inline, so it is already set before the constructor body
        ''' runs; unlike the properties above, it is not part of IFields.
        ''' </summary>
        Public Property AppScreenID As Integer? = 2272

#Region "Layout"

        ''' <summary>
        ''' The tab strip is built last in the constructor, because it needs GridTab to exist
        ''' already.
        ''' </summary>
        Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip

#Region "Grid Tab"

        ''' <summary>
        ''' The grid tab and its save and cancel buttons are not part of IFields; they are specific
        ''' to this screen.
        ''' </summary>
        Public Property [GridTab] As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property GridSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property GridCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

#End Region

#End Region


#End Region

#Region "Properties"

#Region "Business Object Properties"

        ''' <summary>
        ''' Not assigned anywhere in this class, so it stays Nothing until other screen code sets
        ''' it.
        ''' </summary>
        Public Property LocationIDFilter As Integer?

#End Region

#Region "Grid Property"


        ''' <summary>
        ''' Created in the constructor only after every Grid_Columns property has been assigned.
        ''' </summary>
        Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' Every member is Shared, so the column definitions belong to the type rather than to any
        ''' Fields instance; constructing a second Fields replaces the columns seen through the
        ''' first. The grid receives this structure by type, not by instance.
        ''' </summary>
        Friend Structure Grid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property LocationID As GridColumn
            Public Shared Property StockLocationID As GridColumn
            Public Shared Property StockLocationName As GridColumn
            Public Shared Property IsActive As GridColumn
            Public Shared Property DeleteButton As GridColumn
        End Structure


#End Region

#End Region ' Properties

        ''' <summary>
        ''' Order matters here: GridTab must exist before the tab strip is built, and the grid
        ''' columns must be assigned before the grid is created.
        ''' </summary>
        Public Sub New(ByVal Configuration As Configuration)
            _cfg = Configuration

#Region "Styles"

#Region "Label Styles"

            ' The title and tab caption both read "Depot Stock Location", the same caption the
            ' name column gets below.
            Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Depot Stock Location"}
            Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The user info caption is composed once at construction from the current user's
            ' display name and role, so it does not change if the current user changes later;
            ' AutoSize is off, and the text is aligned top right.
            Me.HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName + " - " + RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}


            Me.FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            ' Same caption and font as the expanded label, but with vertical orientation.
            Me.FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = System.Windows.Forms.Orientation.Vertical}
            Me.FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
            Me.FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = ">>", .Height = 29}

            Me.FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
            Me.FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}

            ' The validation text starts empty.
            Me.Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' Only these three filter labels get a design permission of Edit; the header labels
            ' and filter buttons are left at their defaults.
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit

#End Region

#Region "Tabs"

            ' The tab's Name "Grid" is the same string passed as the second argument when the tab
            ' strip is built below.
            Me.GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "Grid", .Caption = "Depot Stock Location"}
            ' The tab is assigned to the "Admin" security group, as are the save button, the
            ' editable columns and the grid.
            Me.GridTab.ControlPermissions.SecurityGroup = "Admin"

#End Region

#Region "Save and Cancel buttons"


            ' Both buttons set DefaultTabStop to False, but only Save is marked as a data action
            ' and tied to the Admin group.
            Me.GridCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            Me.GridSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            Me.GridSaveButton.ControlPermissions.SecurityGroup = "Admin"
#End Region


#End Region

#Region "Definitions"

#Region "Grid Definition"

            ' The six COLUMN_ entries are unbound string columns with no caption and permission
            ' None. COLUMN_ERRORBUTTON differs only in carrying the value 21 and being pinned to
            ' the left.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Unbound_String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Unbound_String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Unbound_String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Unbound_String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Unbound_String, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Unbound_String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' LocationID and StockLocationID are bound by the field-name constants of the
            ' StockLocation data class, as integer columns with no caption and permission None.
            Grid_Columns.LocationID = New GridColumn(ZALRONOR.Common.DAL.Silos.StockLocation.Fields.LOCATIONID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockLocationID = New GridColumn(ZALRONOR.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The name column is the editable text column, with permission Edit, the value 50 and
            ' the "Admin" group.
            Grid_Columns.StockLocationName = New GridColumn(ZALRONOR.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME, ColumnType.String, "Depot Stock Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Edit, False, False, False, True, 50, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsActive is a checkbox column captioned "Active?", centred, and editable under the
            ' Admin group.
            Grid_Columns.IsActive = New GridColumn(ZALRONOR.Common.DAL.Silos.StockLocation.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, True, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The delete column's name is not a data field constant; it is a button column
            ' captioned "X", pinned to the right, editable under Admin.
            Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 21, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The grid is handed the Grid_Columns type and the StockLocationID field name, the
            ' same constant that StockLocationID's column uses, with Edit permission and the
            ' "Admin" group.
            Me.Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), ZALRONOR.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, RalnoRo.WinForms.Security.PermissionType.Edit, False, False, False, False, True, False, "Admin", True, Nothing, Nothing, Nothing, False, False)

#End Region

#End Region

            ' The strip holds a single tab, and "Grid" matches GridTab's Name.
            Me.Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)(New RalnoRo.WinForms.Layout.Tabs.Tab() {
             Me.GridTab
          }),
          "Grid")
            ' This is the one place in the class that reads the stored configuration.
            Me.Tabs.UseCustomKeyHandlers(_cfg)


        End Sub


    End Class

End Namespace
#End Region
