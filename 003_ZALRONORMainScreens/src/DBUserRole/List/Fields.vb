' Builds the control set for a user-role list screen: header labels, a collapsible filter panel,
' one tab holding the grid with save and cancel buttons, and the grid itself. The constructor
' creates every control and assigns the grid column definitions to shared properties of the nested
' Grid_Columns structure. It then passes that structure's type to the Grid constructor, so the
' columns must be assigned before the Grid is built. Because those column properties are Shared,
' each new Fields instance replaces the definitions seen through Grid_Columns by every instance.
Imports RalnoRo
Imports ZALRONOR.Common
Imports ZALRONOR.Common.[Public]
Imports ZALRONOR.Common.DAL.Silos

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Properties
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security

Imports Telerik.WinControls.UI

Namespace DBUserRole.List

    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Set once in the constructor; in this class it is only used when Tabs gets its key
        ''' handlers, at the end of the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region " Interface Properties "
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ' SCREEN - Filter Panel.
        Public Property FilterPanelClearButton As Button Implements IFields.FilterPanelClearButton
        Public Property FilterPanelFilterButton As Button Implements IFields.FilterPanelFilterButton
        Public Property FilterPanelExpandedFilterLabel As Label Implements IFields.FilterPanelExpandedFilterLabel
        Public Property FilterPanelCollapsedFilterLabel As Label Implements IFields.FilterPanelCollapsedFilterLabel
        Public Property FilterPanelCollapseButton As Button Implements IFields.FilterPanelCollapseButton
        Public Property FilterPanelExpandButton As Button Implements IFields.FilterPanelExpandButton

        ''' <summary>
        ''' Created with an empty caption, so it shows nothing until other code sets text on it.
        ''' </summary>
        Public Property Filter_ValidationLabel As Label Implements IFields.Filter_ValidationLabel

        ' FORM
        Public Property AppScreenID As Integer? = 751 Implements IFields.AppScreenID
#End Region

        ' FORM - Tabs.
        Public Property Tabs As TabStrip Implements IFields.Tabs
        Public Property GridTab As Tab
        ''' <summary>
        ''' Exposed to the interface as ListSaveButton, and the cancel button below as
        ''' ListCancelButton, while the class calls them Grid buttons.
        ''' </summary>
        Public Property GridSaveButton As Button Implements IFields.ListSaveButton
        Public Property GridCancelButton As Button Implements IFields.ListCancelButton
        ''' <summary>
        ''' The constructor never assigns this, so it starts as False.
        ''' </summary>
        Public Property IsUserDefinedFilter As Boolean
        Public Property Grid As Grid


        ''' <summary>
        ''' The order matters in two places: the Grid_Columns properties must be set before the Grid
        ''' is created, and Tabs must exist before its key handlers are attached.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            Me.HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14), .ForeColor = Drawing.Color.White, .Caption = "User Roles"}
            Me.HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12), .ForeColor = Drawing.Color.Yellow}
            ' The caption is read from WFSV.CurrentUser once, at construction, so a later change
            ' of user or role is not reflected. With AutoSize off, TopRight alignment places the
            ' text in the label's top right corner.
            Me.HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName + " - " + WFSV.CurrentUser.UserRole, .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25), .ForeColor = Drawing.Color.White, .TextAlignment = Drawing.ContentAlignment.TopRight}

            Me.FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = System.Drawing.Color.White}
            ' Same caption and font as the expanded label, but drawn vertically for the collapsed
            ' state of the panel.
            Me.FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = System.Drawing.Color.White, .TextOrientation = System.Windows.Forms.Orientation.Vertical}

            Me.FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
            ' The two toggle buttons and the two filter action buttons below all share the 29
            ' height used by the grid buttons.
            Me.FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}

            ' The ampersand marks the access-key letter, so Clear takes "l" and does not share "C"
            ' with Cancel.
            Me.FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
            Me.FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}

            Me.Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)}

            ' Only these three filter labels get an explicit design permission; the buttons keep
            ' whatever default the Button class gives them.
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible

            Me.GridTab = New Tab() With {.Name = "Grid", .Caption = "User Roles"}
            ' The Admin security group is set on this tab, on the save button, on the grid, and on
            ' the visible grid columns, but not on the cancel button.
            Me.GridTab.ControlPermissions.SecurityGroup = "Admin"
            Me.GridCancelButton = New Button() With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            ' Save is the only button marked as a data action; both grid buttons are kept out of
            ' the default tab order.
            Me.GridSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            Me.GridSaveButton.ControlPermissions.SecurityGroup = "Admin"

            ' These six bookkeeping columns are hidden text columns named by string literals
            ' rather than data field names, so they are not bound to DBUserRole fields.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the other bookkeeping columns, this one has width 21 and is pinned to the
            ' left, though it is still hidden.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Data columns take their names from DBUserRole.Fields so they line up with the data
            ' source; IsUserDefined is a hidden checkbox and UserRoleID a hidden number column.
            Grid_Columns.IsUserDefined = New GridColumn(Global.ZALRONOR.Common.DAL.Silos.DBUserRole.Fields.ISUSERDEFINED, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.UserRoleID = New GridColumn(Global.ZALRONOR.Common.DAL.Silos.DBUserRole.Fields.USERROLEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only visible data column; compared with the hidden ones it adds the "User Role"
            ' header, two True flags, the value 25 and the Admin group.
            Grid_Columns.UserRoleName = New GridColumn(Global.ZALRONOR.Common.DAL.Silos.DBUserRole.Fields.USERROLENAME, ColumnType.Text, "User Role", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, True, True, 25, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The two action buttons are pinned right with widths 67 and 21, and differ in which
            ' of their first two Boolean flags is True.
            Grid_Columns.ViewDBUserButton = New GridColumn("GRID_VIEWDBUSERBUTTON", ColumnType.Button, "Users >>", 67, PinnedColumnPosition.Right, PermissionType.Visible, True, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 21, PinnedColumnPosition.Right, PermissionType.Visible, False, True, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Keyed by USERROLEID, with NameOf(Me.Grid) giving the name "Grid" and
            ' GetType(Grid_Columns) handing over the column set built above.
            Me.Grid = New Grid(NameOf(Me.Grid), GetType(Grid_Columns), Global.ZALRONOR.Common.DAL.Silos.DBUserRole.Fields.USERROLEID, PermissionType.Visible, False, False, False, False, False, False, "Admin", True, Nothing, Nothing, Nothing, False, False)
            ' The strip holds only GridTab, and the "Grid" argument matches that tab's Name.
            Me.Tabs = New TabStrip(New List(Of Tab)(New Tab() {GridTab}), "Grid")
            ' Needs _cfg and the finished Tabs, which is why it is the last step.
            Me.Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        ''' <summary>
        ''' A holder for column definitions reached through shared properties; the constructor fills
        ''' every property here.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property IsUserDefined As GridColumn
            Public Shared Property UserRoleID As GridColumn
            Public Shared Property UserRoleName As GridColumn

            Public Shared Property ViewDBUserButton As GridColumn
            Public Shared Property DeleteButton As GridColumn

        End Structure

    End Class

End Namespace
