' Builds every control the titles list screen shows: the header labels, one Grid tab with Save and
' Cancel buttons, the column definitions and the grid itself. The constructor does this in a fixed
' order. The labels, tab and buttons come first. Then each column is stored in the shared
' Grid_Columns properties, and only after that is the Grid created from GetType(Grid_Columns) and
' the TabStrip wrapped around the single tab. Because those column properties are Shared, each new
' Fields instance replaces the columns of any earlier one. The tab, the Save button, the editable
' columns and the grid all name the Admin security group.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security



Namespace Title.List
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Configuration given to the constructor; the constructor uses it only to set up the tab
    ''' strip's custom key handlers.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? Implements IFields.AppScreenID
    Public Property Tabs As TabStrip Implements IFields.Tabs
    Public Property GridTab As Tab
    Public Property GridSaveButton As Button
    Public Property GridCancelButton As Button
    Public Property Grid As Grid

    Sub New(configuration As Configuration)
        Me.AppScreenID = 791
        Me._cfg = configuration
        Me.HeaderPanelTitleLabel = New Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Titles"}
        Me.HeaderPanelSubTitleLabel = New Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' The caption joins the current user's display name and role with " - ". It is computed
        ' once, when the constructor runs, so a later change of user is not reflected.
        Me.HeaderPanelUserInfoLabel = New Label With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName + " - " + RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        Me.GridTab = New Tab With {.Name = "Grid", .Caption = "Titles"}
        ' The tab, the Save button, the TitleName, IsActive and delete columns, and the grid all
        ' name this same Admin group.
        Me.GridTab.ControlPermissions.SecurityGroup = "Admin"
        Me.GridCancelButton = New Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        Me.GridSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        Me.GridSaveButton.ControlPermissions.SecurityGroup = "Admin"

        ' Six bookkeeping string columns. Only the error button is pinned left, with width 21; the
        ' other five are unpinned.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, CellsFrozen:= Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, CellsFrozen:= Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, CellsFrozen:= Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, CellsFrozen:= Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, ColumnWidth:=21, CellsFrozen:= Telerik.WinControls.UI.PinnedColumnPosition.Left)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, CellsFrozen:= Telerik.WinControls.UI.PinnedColumnPosition.None)

        ' Key column, named by the DAL field constant; the grid's constructor gets the same
        ' constant as its third argument.
        Grid_Columns.TitleID = New GridColumn(Global.ZALRONOR.Common.DAL.Silos.Title.Fields.TITLEID, ColumnType.Integer, CellsFrozen:= Telerik.WinControls.UI.PinnedColumnPosition.None)

        ' Captioned Title with Update permission for Admin; the positional flags follow the
        ' GridColumn constructor's parameter order.
        Grid_Columns.TitleName = New GridColumn(Global.ZALRONOR.Common.DAL.Silos.Title.Fields.TITLENAME, ColumnType.String, "Title", Nothing,
                                   Telerik.WinControls.UI.PinnedColumnPosition.None,
                                   PermissionType.Update,
                                   False, False, False, True, 15,
                                   SecurityGroup:="Admin")

        ' Boolean column captioned "Active?", 60 wide with centered cells, whose cell default
        ' value is True.
        Grid_Columns.IsActive = New GridColumn(Global.ZALRONOR.Common.DAL.Silos.Title.Fields.ISACTIVE, ColumnType.Boolean, "Active?", ColumnWidth:=60,
                                   CellsFrozen:= Telerik.WinControls.UI.PinnedColumnPosition.None,
                                   CellsAlignment:=System.Drawing.ContentAlignment.MiddleCenter,
                                   CellsPermissions:= PermissionType.Update,
                                   SecurityGroup:="Admin",
                                   CellsDefaultValue:=True)

        ' Delete column captioned X, 21 wide and pinned right, opposite the left-pinned error
        ' button.
        Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.DeleteButton, "X", 21,
                                   Telerik.WinControls.UI.PinnedColumnPosition.Right,
                                   PermissionType.Update,
                                   False, True,
                                   SecurityGroup:="Admin",
                                   CellsAlignment:=System.Drawing.ContentAlignment.MiddleLeft)

        ' Created only after every Grid_Columns property above is assigned, so the type it
        ' receives already holds these column instances.
        Me.Grid = New Grid("Grid", GetType(Grid_Columns), Global.ZALRONOR.Common.DAL.Silos.Title.Fields.TITLEID, PermissionType.Update, False, False, False, False, True, False, "Admin", True, Nothing, Nothing, Nothing, False, False)
        ' GridTab is the strip's only tab, and the "Grid" argument matches its Name.
        Me.Tabs = New TabStrip(New List(Of Tab)({Me.GridTab}), "Grid")
        Me.Tabs.UseCustomKeyHandlers(Me._cfg)
    End Sub

    ''' <summary>
    ''' Every member is a Shared property, so the structure acts as a type-level holder that is
    ''' passed to the Grid by type; no instance of it is created here.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property TitleID As GridColumn
        Public Shared Property TitleName As GridColumn
        Public Shared Property IsActive As GridColumn
        Public Shared Property DeleteButton As GridColumn
    End Structure

End Class
End Namespace
