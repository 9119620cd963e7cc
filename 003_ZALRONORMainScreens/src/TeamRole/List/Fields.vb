' Builds every control the team role list screen exposes through IFields: the header labels, one
' grid tab with Save and Cancel buttons, and the editable grid. All of this happens in the
' constructor, in a fixed order. It creates the labels, the tab and the buttons, then the
' Grid_Columns definitions, then the Grid, then the TabStrip, and last the custom key handlers,
' which need both the TabStrip and the Configuration kept in _cfg. Column definitions are stored
' in shared properties of Grid_Columns, so all instances share them, and the Grid is given only
' that structure's type.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Silos
Imports ZALRONOR.Common.Silos.Grid
Imports ZALRONOR.Common.Silos.Framework
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports Telerik.WinControls.UI

Namespace TeamRole.List
Public Class Fields
  Implements IFields

#Region " Screen Options "

  ''' <summary>
  ''' Kept only so the constructor can pass it to Tabs.UseCustomKeyHandlers once the TabStrip
  ''' exists.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#End Region

#Region " IFields Implementation "

  Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

  Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

  Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

  Public Property AppScreenID As Integer? = 2369 Implements IFields.AppScreenID

  Public Property Tabs As TabStrip Implements IFields.Tabs

#End Region

#Region " ISideBarHideButtonFields Implementation"


#End Region

#Region " Tabs Layout "

  Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab Implements IFields.GridTab

#End Region

#Region " Detail Layout "

  Public Property GridSaveButton As Button Implements IFields.GridSaveButton

  Public Property GridCancelButton As Button Implements IFields.GridCancelButton

#End Region

#Region " Grids "

  Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid Implements IFields.Grid

#End Region

#Region " Constructor "

  Public Sub New(configuration As Configuration)

    _cfg = configuration

    HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Team Roles"}
    HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}
    ' The caption is concatenated once, when Fields is constructed, so it shows the user who was
    ' current at that moment.
    HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = System.Drawing.Color.White, .TextAlignment = ContentAlignment.TopRight}

    GridTab = New Tab With {.Name = "Grid", .Caption = "Team Roles"}
    ' The same "Team Role" security group string also appears on the Save button, on the editable
    ' columns and on the grid.
    GridTab.ControlPermissions.SecurityGroup = "Team Role"

    GridCancelButton = New Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
    ' Only Save is marked as a data action; Cancel is built without IsDataAction.
    GridSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

    GridSaveButton.ControlPermissions.SecurityGroup = "Team Role"

#Region " Grid "

    ' These six columns use literal names and no caption, unlike the data columns below, whose
    ' names come from the data layer's TeamRole field constants.
    Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Of the error columns, this is the only one given a width (21) and pinned to the left.
    Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The TeamRoleID column has no caption and PermissionType.None, while the three columns after
    ' it use PermissionType.Edit; the Grid below passes the same TEAMROLEID constant.
    Grid_Columns.TeamRoleID = New GridColumn(ZALRONOR.Common.DAL.Silos.TeamRole.Fields.TEAMROLEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.TeamRoleName = New GridColumn(ZALRONOR.Common.DAL.Silos.TeamRole.Fields.TEAMROLENAME, ColumnType.Text, "Team Role", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, 25, Nothing, Nothing, "Team Role", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Only HourlyRate passes the pair 0 and 1000000000000L, and "c2", the .NET standard currency
    ' format with two decimals, is passed twice; MiddleRight alignment sets it apart from the text
    ' columns.
    Grid_Columns.HourlyRate = New GridColumn(ZALRONOR.Common.DAL.Silos.TeamRole.Fields.HOURLYRATE, ColumnType.Numeric, "Hourly Rate", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 1000000000000L, "Team Role", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
    Grid_Columns.IsActive = New GridColumn(ZALRONOR.Common.DAL.Silos.TeamRole.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Team Role", ColumnSummaryType.None, Nothing, False, True, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The delete column has no data field behind it ("GRID_DELETEBUTTON"), shows "X", is 21 wide
    ' and is pinned to the right, mirroring the error button on the left.
    Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 21, PinnedColumnPosition.Right, PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "Team Role", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' The Grid is handed the Grid_Columns type rather than column objects, so the shared
    ' properties assigned above are the only column values reachable through that type; they have
    ' to be set before this line.
    Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), ZALRONOR.Common.DAL.Silos.TeamRole.Fields.TEAMROLEID, PermissionType.Enabled, False, False, False, False, True, False, "Team Role", True, Nothing, Nothing, Nothing, False, False)

#End Region

#Region " Tabs "

    ' The list holds just GridTab, and "Grid" is the same string as GridTab.Name.
    Tabs = New TabStrip(New System.Collections.Generic.List(Of Tab)({GridTab}), "Grid")

#End Region

    ' Must come after Tabs is assigned, because calling it on a Nothing TabStrip would throw.
    Tabs.UseCustomKeyHandlers(_cfg)

  End Sub

#End Region



#Region " Grid Columns "


  ''' <summary>
  ''' Because the properties are Shared, each new Fields instance overwrites the columns that every
  ''' earlier instance sees.
  ''' </summary>
  Friend Structure Grid_Columns
    Public Shared Property COLUMN_ISVALID As GridColumn
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    Public Shared Property COLUMN_ISDELETED As GridColumn
    Public Shared Property COLUMN_ERRORFLAG As GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As GridColumn

    Public Shared Property COLUMN_ERRORTEXT As GridColumn
    Public Shared Property TeamRoleID As GridColumn
    Public Shared Property TeamRoleName As GridColumn
    Public Shared Property HourlyRate As GridColumn
    Public Shared Property IsActive As GridColumn
    Public Shared Property DeleteButton As GridColumn
  End Structure


#End Region

  End Class
End Namespace
