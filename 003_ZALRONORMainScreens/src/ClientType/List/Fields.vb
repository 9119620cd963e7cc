' Builds the controls for a client-type list screen: three header labels, one tab, Save and Cancel
' buttons, and a grid. Fields owns these controls, but the grid's column definitions are kept in
' shared properties of Grid_Columns. The constructor fills those shared properties first, then
' hands the grid the Grid_Columns type rather than column instances. Because the properties are
' shared, every new Fields replaces the columns set by any earlier instance. The Grid_DATA module
' holds one cached data item for the whole application and checks it with IsValid.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels

Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Controls.Buttons
Imports ZALRONOR.Common.DAL
Imports RalnoRo.WinForms.Layout.Tabs

Namespace ClientType.List
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Held only so the tab strip can be given it in the last step of the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        Public Property AppScreenID As Integer? = 794 Implements IFields.AppScreenID


        ' Layout
        Public Property Tabs As TabStrip Implements IFields.Tabs
        Public Property GridTab As Layout.Tabs.Tab


        ' Grid Buttons
        Public Property GridSaveButton As Controls.Buttons.Button
        Public Property GridCancelButton As Controls.Buttons.Button

        ' Grid        
        Public Property Grid As Grid

        ''' <summary>
        ''' Steps run in order: labels, the tab and buttons, the shared column definitions, the
        ''' grid, then the tab strip. The grid is created only after every Grid_Columns property has
        ''' been assigned.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            ' We shouldn't need to set this anymore but leaving as a reminder - the color should be getting set from the Styles.vb file located at \Styles
            Me.HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Client Types"}
            Me.HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
            ' The user name and role are read once, when the object is built. The caption takes
            ' the form "DisplayName - UserRole" and does not change if the current user changes
            ' later.
            Me.HeaderPanelUserInfoLabel = New Label With {.Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}


            ' The Name "Grid" must match the tab name passed to TabStrip below, or that tab is not
            ' selected first.
            GridTab = New Layout.Tabs.Tab With {.Name = "Grid", .Caption = "Client Types"}
            GridTab.ControlPermissions.SecurityGroup = "Admin"
            GridCancelButton = New Controls.Buttons.Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            ' Save is flagged as a data action and limited to the Admin group; Cancel is neither.
            GridSaveButton = New Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            GridSaveButton.ControlPermissions.SecurityGroup = "Admin"

            ' The six COLUMN_ bookkeeping columns are built the same way: no caption, no width,
            ' PermissionType.NONE. The one exception is the error-button column.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NONE, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NONE, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NONE, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NONE, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the other bookkeeping columns, this one has a width of 21 and is pinned to
            ' the left edge.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBoxColumn, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.NONE, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NONE, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The ID column uses the same field name that the Grid constructor receives below as
            ' its key field.
            Grid_Columns.ClientTypeID = New GridColumn(Silos.ClientType.Fields.CLIENTTYPEID, ColumnType.IDColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NONE, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the system columns, this column is editable for the Admin group, has a
            ' caption, sets one extra flag to True and passes 25 in the next argument.
            Grid_Columns.ClientTypeName = New GridColumn(Silos.ClientType.Fields.CLIENTTYPENAME, ColumnType.TextBoxColumn, "Client Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.EDIT, False, False, False, True, 25, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A centred checkbox column, 60 wide, editable by Admin.
            Grid_Columns.IsActive = New GridColumn(Silos.ClientType.Fields.ISACTIVE, ColumnType.CheckBoxColumn, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.EDIT, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, True, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A delete button column, 21 wide and pinned to the right, shown with the caption "X".
            ' It is not bound to a data field.
            Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.ButtonColumn, "X", 21, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.EDIT, False, True, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The grid receives the Grid_Columns type instead of column objects, so it sees
            ' whatever the shared properties hold at that moment.
            Grid = New Grid("Grid", GetType(Grid_Columns), Silos.ClientType.Fields.CLIENTTYPEID, PermissionType.EDIT, False, False, False, False, True, False, "Admin", True, Nothing, Nothing, Nothing, False, False)

            ' The tab strip holds a single tab, and "Grid" picks it by name.
            Tabs = New TabStrip(New List(Of Layout.Tabs.Tab)({GridTab}), "Grid")

            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub


        ''' <summary>
        ''' Shared properties are stored once per type, not once per Fields instance. The most
        ''' recently constructed Fields therefore decides which columns every user of Grid_Columns
        ''' sees.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property ClientTypeID As GridColumn
            Public Shared Property ClientTypeName As GridColumn
            Public Shared Property IsActive As GridColumn
            Public Shared Property DeleteButton As GridColumn

        End Structure

    End Class

    ''' <summary>
    ''' Module members are shared across the application, so there is one CacheItem for all
    ''' instances of this screen.
    ''' </summary>
    Friend Module Grid_DATA
        Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns False when no item is held, when the data layer no longer reports its cache ID,
        ''' or when its expiry time has been reached. Because the test is &lt;=, an expiry equal to
        ''' Date.Now counts as expired.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If Not RENNONOR.DataLayer.ClientType.CacheExists(CacheItem.CacheItemID) _
                OrElse CacheItem.ExpiryDateTime <= Date.Now _
            Then

                ' Clearing the item means later calls return False at the first check and do not
                ' query the data layer again.
                CacheItem = Nothing
                Return False

            End If
            Return True
        End Function

    End Module

End Namespace
