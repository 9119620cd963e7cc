' Builds the header labels, single tab, grid column definitions and grid for a depots list screen,
' and exposes them through IFields. The constructor fills these in order and finishes by wrapping
' the tab in a TabStrip with key handlers driven by the supplied configuration. Column definitions
' are Shared properties of the nested Grid_Columns structure, so every Fields instance shares and
' overwrites them. They are filled before the Grid is given that structure's type. The tab, the
' grid and the editable columns are all tied to the "Admin" security group.
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Labels

Namespace Location.List
    Public Class Fields : Implements IFields


        ''' <summary>
        ''' The constructor sets all three header labels, so none is Nothing after construction.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' The initializer runs before the constructor body, and the constructor never changes this
        ''' value.
        ''' </summary>
        Public Property AppScreenID As Integer? = 2270 Implements IFields.AppScreenID

        Public Property Tabs As TabStrip Implements IFields.Tabs

        Public Property GridTab As Tab Implements IFields.GridTab

        Public Property Grid As Grid Implements IFields.Grid

        ''' <summary>
        ''' Kept from the constructor and used in this class only for the TabStrip's custom key
        ''' handlers.
        ''' </summary>
        Private ReadOnly _cfg As [Configuration]

        ''' <summary>
        ''' The order is labels, tab, columns, grid, then TabStrip. The shared column properties are
        ''' set before GetType(Grid_Columns) reaches the Grid, and the tab exists before it goes
        ''' into the TabStrip list.
        ''' </summary>
        Public Sub New(configuration As [Configuration])
            ' Assign parameter variables
            _cfg = configuration

            ' Instantiate other properties
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Depots"
            }

            ' Only the font and colour are set here, so it has no caption until a caller assigns
            ' one.
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' The caption is built once from the current user, so a display name Ann with role
            ' Admin gives "Ann - Admin". It is not refreshed later. AutoSize is off so the text
            ' can sit at the top-right of a fixed-size label.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            ' The Name "Grid" is the same string passed to the TabStrip below.
            GridTab = New Tab With {
                .Name = "Grid",
                .Caption = "Depots"
            }
            GridTab.ControlPermissions.SecurityGroup = "Admin"

            ' Six bookkeeping columns use literal names rather than data-layer field names and are
            ' all Hidden. Only the error button differs, with the value 21 and left pinning.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' This column is hidden from view, yet its field name is also the Grid constructor's
            ' third argument.
            Grid_Columns.LocationID = New GridColumn(DAL.Silos.Location_List.Fields.LOCATIONID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Each editable text column has PermissionType.Edit and the "Admin" group. Most pass
            ' 50 in the eleventh slot, while the address passes 152.
            Grid_Columns.LocationName = New GridColumn(DAL.Silos.Location_List.Fields.LOCATIONNAME, ColumnType.TextBox, "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 50, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ShortAddress = New GridColumn(DAL.Silos.Location_List.Fields.SHORTADDRESS, ColumnType.TextBox, "Address", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 152, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DefaultStockLocationName = New GridColumn(DAL.Silos.Location_List.Fields.DEFAULTSTOCKLOCATIONNAME, ColumnType.TextBox, "Default Stock Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 50, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PhoneNo = New GridColumn(DAL.Silos.Location_List.Fields.PHONENO, ColumnType.TextBox, "Phone No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 50, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only checkbox column, and it centres its content.
            Grid_Columns.IsActive = New GridColumn(DAL.Silos.Location_List.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This column is pinned right with View permission. It is the only column whose
            ' seventh and eighth arguments are True, and its name is not a data-layer field.
            Grid_Columns.EditLocationButton = New GridColumn("GRID_EDITLOCATIONBUTTON", ColumnType.Button, ">>", 28, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.View, True, True, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The Grid gets the structure type just populated, the id field name,
            ' PermissionType.Enabled and the "Admin" group.
            Grid = New Grid("Grid",
                            GetType(Grid_Columns),
                            DAL.Silos.Location_List.Fields.LOCATIONID,
                            PermissionType.Enabled,
                            False, False, False, False, True, False,
                            "Admin",
                            False, Nothing, Nothing, Nothing, False, False)


            Tabs = New TabStrip(New List(Of Tab)({GridTab}),
                                "Grid")
            ' This call needs both the stored configuration and an existing Tabs, hence its place
            ' last.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

        ''' <summary>
        ''' Because these properties are Shared, one set exists per process rather than per
        ''' instance. They stay Nothing until the first Fields constructor runs, and every later
        ''' constructor replaces them all.
        ''' </summary>
        Friend Structure Grid_Columns


            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property LocationID As GridColumn

            Public Shared Property LocationName As GridColumn

            Public Shared Property ShortAddress As GridColumn

            Public Shared Property DefaultStockLocationName As GridColumn

            Public Shared Property PhoneNo As GridColumn

            Public Shared Property IsActive As GridColumn

            Public Shared Property EditLocationButton As GridColumn
        End Structure

    End Class
End Namespace
