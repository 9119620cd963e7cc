' Builds the controls for a remote server list screen: header labels, one grid tab, an add button,
' and a grid whose columns are held in shared properties of Grid_Columns. The constructor fills
' each property in a fixed order. It sets the header labels, then the tab and button, then every
' column, then the grid, which receives the Grid_Columns type and the server ID key field. Last
' comes the tab strip, which gets the configuration's key handlers. Every visible control and data
' column uses the "System" security group.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace RemoteServer.List
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Set only in the constructor and passed to the tab strip's custom key handlers, so it has
        ''' to be assigned before the tab strip is set up.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Its properties are Shared, so constructing a second Fields replaces the column objects
        ''' seen through every instance; no instance of the structure itself is created.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property RemoteServerID As GridColumn
            Public Shared Property AdminName As GridColumn
            Public Shared Property ServerTypeName As GridColumn
            Public Shared Property ServerName As GridColumn
            Public Shared Property UserName As GridColumn
            Public Shared Property DisplayName As GridColumn
            Public Shared Property Port As GridColumn
            Public Shared Property IsSecure As GridColumn
            Public Shared Property EditRemoteServerButton As GridColumn
        End Structure

        Public Sub New(ByVal configuration As Configuration)
            AppScreenID = 1153
            _cfg = configuration

            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Remote Servers"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
            ' The text is built once at construction, so it shows the user's name and role as they
            ' were when these fields were created.
            HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName + " - " + WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont, .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            GridTab = New Tab With {.Name = "Grid", .Caption = "Remote Servers"}
            GridTab.ControlPermissions.SecurityGroup = "System"
            AddRemoteServerButton = New Button With {.Caption = "&Add Remote Server", .Name = "AddRemoteServer", .Height = 29, .IsDataAction = True}
            AddRemoteServerButton.ControlPermissions.SecurityGroup = "System"

            ' The six bookkeeping columns get only a name and the String type, with no caption.
            ' Only the error button column is given a width (21) and pinned to the left.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String)

            ' The record's key column uses the same field name that the grid later receives as its
            ' key field.
            Grid_Columns.RemoteServerID = New GridColumn(ZALRONOR.Common.DAL.Silos.RemoteServer.Fields.REMOTESERVERID, ColumnType.IntegerField)
            Grid_Columns.AdminName = New GridColumn(ZALRONOR.Common.DAL.Silos.RemoteServer.Fields.ADMINNAME, ColumnType.String, "Name", Nothing, PinnedColumnPosition.None, PermissionType.View, , , , , 50, SecurityGroup:="System")
            Grid_Columns.ServerTypeName = New GridColumn(ZALRONOR.Common.DAL.Silos.RemoteServer.Fields.SERVERTYPENAME, ColumnType.String, "Server Type", Nothing, PinnedColumnPosition.None, PermissionType.View, , , , , 35, SecurityGroup:="System")
            Grid_Columns.ServerName = New GridColumn(ZALRONOR.Common.DAL.Silos.RemoteServer.Fields.SERVERNAME, ColumnType.String, "Server", Nothing, PinnedColumnPosition.None, PermissionType.View, , , , , 100, SecurityGroup:="System")
            Grid_Columns.UserName = New GridColumn(ZALRONOR.Common.DAL.Silos.RemoteServer.Fields.USERNAME, ColumnType.String, "Username", Nothing, PinnedColumnPosition.None, PermissionType.View, , , , , 50, SecurityGroup:="System")
            Grid_Columns.DisplayName = New GridColumn(ZALRONOR.Common.DAL.Silos.RemoteServer.Fields.DISPLAYNAME, ColumnType.String, "Display Name", Nothing, PinnedColumnPosition.None, PermissionType.View, , , , , 50, SecurityGroup:="System")
            ' The "n0" format shows a port such as 8443 as "8,443" under an en-US culture, with no
            ' decimals. The footer uses the same format, and values are right-aligned in a column
            ' 60 wide.
            Grid_Columns.Port = New GridColumn(ZALRONOR.Common.DAL.Silos.RemoteServer.Fields.PORT, ColumnType.IntegerField, "Port", 60, PinnedColumnPosition.None, PermissionType.View, , , , , , , , "System", , , , , ContentAlignment.MiddleRight, FormatString:="n0", FooterFormatString:="n0")
            Grid_Columns.IsSecure = New GridColumn(ZALRONOR.Common.DAL.Silos.RemoteServer.Fields.ISSECURE, ColumnType.BooleanField, "Secure?", 60, PinnedColumnPosition.None, PermissionType.View, , , , , , , , "System", , , , , ContentAlignment.MiddleCenter)
            ' This ">>" button column is not bound to a data field name. It is pinned to the
            ' right, is editable, and needs Edit permission, unlike the view-only data columns.
            Grid_Columns.EditRemoteServerButton = New GridColumn("GRID_EDITREMOTESERVERBUTTON", ColumnType.ButtonField, ">>", 28, PinnedColumnPosition.Right, PermissionType.Edit, AllowEdit:=True, AllowFreeze:=True, SecurityGroup:="System")

            ' Built after every Grid_Columns property is assigned, so each shared column already
            ' holds this instance's object when the grid is given the type.
            Grid = New Controls.Grids.Grid("Grid", GetType(Grid_Columns), ZALRONOR.Common.DAL.Silos.RemoteServer.Fields.REMOTESERVERID, PermissionType.Edit, SecurityGroup:="System")
            ' The second argument, "Grid", matches GridTab's Name.
            Tabs = New TabStrip(New List(Of Tab) From {
                GridTab
            }, "Grid")
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Declared nullable, but the constructor always sets it.
        ''' </summary>
        Public Property AppScreenID As Integer? Implements IFields.AppScreenID
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        Public Property AddRemoteServerButton As Button
        Public Property Grid As Controls.Grids.Grid

    End Class
End Namespace
