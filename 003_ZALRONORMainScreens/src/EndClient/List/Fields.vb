' Builds the controls of an end-user list screen: three header labels, one tab holding an editable
' grid with save and cancel buttons, and the tab strip that hosts the tab. The constructor creates
' everything once. It fills the shared column definitions in Grid_Columns first, then builds the
' grid from that structure's type, so the columns must exist before the grid is made. The finished
' controls are exposed as properties, and several are tied to the "Admin" security group.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.DAL.Silos.EndClient

Namespace EndClient.List
''' <summary>
''' Each instance has its own controls, but the grid columns live in shared properties, so every new
''' instance replaces the columns that all instances see.
''' </summary>
Public Class Fields
    Implements IFields
    ''' <summary>
    ''' Kept only to pass to the tab strip's key handlers at the end of the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    ''' <summary>
    ''' Initializes the window's field, grids, etc.
    ''' </summary>
    ''' <param name="configuration">Configuration (used for grids, etc.</param>
    ''' <remarks></remarks>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "End Users"}
        ' Only font and colour are set here, so the subtitle starts with no caption.
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' The caption is read once, when the screen is built, as display name, " - ", then role,
        ' so later changes to the user are not reflected. With AutoSize off, the text is aligned
        ' top-right inside a fixed box.
        HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, _
            .Font = StyleHelper.GetFont(8.25), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        GridTab = New Tab With {.Name = "Grid",
            .Caption = "End Users"
                                }
        ' The tab uses the "Admin" group, the same group given to the save button and the editable
        ' columns.
        GridTab.ControlPermissions.SecurityGroup = "Admin"
        ' Unlike Save, Cancel has no security group; both buttons are kept out of the default tab
        ' order and are 29 high.
        GridCancelButton = New Button With {.Caption = "&Cancel", .[Height] = 29, .DefaultTabStop = False}
        GridSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .[Height] = 29, .DefaultTabStop = False}
        GridSaveButton.ControlPermissions.SecurityGroup = "Admin"
        'Grid columns
        Fields.Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This column, COLUMN_ISVALID above and the next four are hidden text columns with no
        ' caption, used for row state and errors.
        Fields.Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is the only one of those columns with a fixed width, 21, and it is pinned to the
        ' left edge.
        Fields.Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A hidden number column; its field name is passed again as a Grid constructor argument
        ' when the grid is built.
        Fields.Grid_Columns.EndClientID = New GridColumn(Global.ZALRONOR.Common.DAL.Silos.EndClient.Fields.ENDCLIENTID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The one visible text column, captioned "End User"; like Active? and the delete button,
        ' it carries the "Admin" group argument.
        Fields.Grid_Columns.EndClientName = New GridColumn(Global.ZALRONOR.Common.DAL.Silos.EndClient.Fields.ENDCLIENTNAME, ColumnType.Text, "End User", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.All, False, False, False, True, 25, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.IsActive = New GridColumn(Global.ZALRONOR.Common.DAL.Silos.EndClient.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.All, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, True, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A button column captioned "X", 21 wide and pinned right, mirroring the error button on
        ' the left; its name is not a data field.
        Fields.Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 21, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.All, False, True, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        'Grid
        Me.Grid = New Grid("Grid", GetType(Fields.Grid_Columns), Global.ZALRONOR.Common.DAL.Silos.EndClient.Fields.ENDCLIENTID, PermissionType.All, False, False, False, False, True, False, "Admin", True, Nothing, Nothing, Nothing, False, False)
        ' The strip holds the single grid tab, and its "Grid" argument matches that tab's Name.
        Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
        ' This must run after the strip exists, since it hands the stored configuration to the
        ' strip's key handling.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

#Region "Screen Info"

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Unlike its neighbours, this is not an IFields member; it starts at 851.
    ''' </summary>
    Public Property AppScreenID As Integer? = 851
#End Region

#Region "Tabs"
    Public Property Tabs As TabStrip Implements IFields.Tabs
#End Region

#Region "Grid"

    Public Property GridTab As Tab
    Public Property GridSaveButton As Button
    Public Property GridCancelButton As Button
    Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid Implements IFields.Grid

    ''' <summary>
    ''' The Grid constructor receives this structure's type, not an instance; every member is
    ''' Shared.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property EndClientID As GridColumn
        Public Shared Property EndClientName As GridColumn
        Public Shared Property IsActive As GridColumn
        Public Shared Property DeleteButton As GridColumn
    End Structure
#End Region

End Class
End Namespace
