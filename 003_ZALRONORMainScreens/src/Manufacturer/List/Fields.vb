' Builds the controls for a manufacturer list screen: three header labels, one tab, save and
' cancel buttons, a grid and its column definitions, then wraps the tab in a tab strip opened on
' "Grid". Column definitions live in shared properties of Grid_Columns, and the constructor fills
' every one of them before the grid is created and handed that structure's type. Because those
' properties are shared, each new Fields instance replaces the definitions that all instances see.
' Grid_DATA holds one module-wide cache item, and IsValid clears it once it has expired or its
' cache entry is gone.
Imports ZALRONOR.Common.DAL.Models
Imports RalnoRo.WinForms.Interfaces
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms.Screens
Imports RalnoRo.WinForms.Controls

Namespace Manufacturer.List
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Set once by the constructor and read only when the tab strip's key handlers are set up
        ''' at its end.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The order matters: the columns must exist before the grid is built, and the tab must
        ''' exist before the tab strip that lists it.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Manufacturer"}

            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}

            ' The caption is built once, at construction, as "<display name> - <role>", so it does
            ' not follow a later change of the current user.
            HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False), .ForeColor = System.Drawing.Color.White, .TextAlignment = System.Drawing.ContentAlignment.TopRight}

            Me.GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {.Name = "Grid", .Caption = "Manufacturer"}
            ' Ties the tab to the "Admin" security group, the same group used by the save button,
            ' the grid and the editable columns.
            Me.GridTab.ControlPermissions.SecurityGroup = "Admin"

            GridCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}

            ' Only Save is flagged as a data action and given a security group; Cancel has
            ' neither.
            GridSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

            GridSaveButton.ControlPermissions.SecurityGroup = "Admin"

            ' The six COLUMN_ entries share one pattern: read-only text columns named by literal
            ' strings rather than by silo field constants.
            Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike its five siblings, this column gets a fixed width of 21 and is pinned left,
            ' mirroring the delete button, which is pinned right at the same width.
            Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Hidden column bound to the silo's MANUFACTURERID constant; the same constant is also
            ' the third argument of the Grid constructor below.
            Grid_Columns.ManufacturerID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERID, RalnoRo.WinForms.Controls.Grids.ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Visible name column with header "Manufacturer" and the "Admin" group; it is the only
            ' column with the tenth argument True and 25 as the eleventh.
            Grid_Columns.ManufacturerName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Manufacturer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NotSet, False, False, False, True, 25, Nothing, Nothing, "Admin", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Boolean column headed "Active?", 60 wide and centred, with True as its eighteenth
            ' argument.
            Grid_Columns.IsActive = New RalnoRo.WinForms.Controls.Grids.GridColumn(ZALRONOR.Common.DAL.Silos.Manufacturer.Fields.ISACTIVE, RalnoRo.WinForms.Controls.Grids.ColumnType.Boolean, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NotSet, False, False, False, False, Nothing, Nothing, Nothing, "Admin", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, True, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Its name is a literal rather than a silo field, so it is not bound to manufacturer
            ' data; it shows "X", is 21 wide, is pinned right and is the only column whose eighth
            ' argument is True.
            Grid_Columns.DeleteButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_DELETEBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "X", 21, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.NotSet, False, True, False, False, Nothing, Nothing, Nothing, "Admin", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' All ten shared column properties are assigned above, so they hold this instance's
            ' definitions when the type is handed over here; moved earlier, they would be Nothing
            ' on the first construction or still hold a previous instance's columns.
            Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Fields.Grid_Columns), ZALRONOR.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERID,
                RalnoRo.WinForms.Security.PermissionType.NotSet, False, False, False, False, True, False, "Admin", True, Nothing, Nothing, Nothing, False, False)

            ' A single-tab list; the "Grid" passed next to it matches GridTab.Name.
            Dim tabList As List(Of RalnoRo.WinForms.Layout.Tabs.Tab) = New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)(New RalnoRo.WinForms.Layout.Tabs.Tab() {GridTab})
            Me.Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(tabList, "Grid")
            ' Uses the configuration kept in _cfg from the constructor argument.
            Me.Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel

        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Every instance starts with 855, though the nullable type lets a caller clear it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 855 Implements IFields.AppScreenID
        Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip Implements IFields.Tabs

        Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab

        Public Property GridSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property GridCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' Every member is Shared, so copies of this structure carry no data; the values belong to
        ''' the type and are overwritten by each Fields constructor.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

            Public Shared Property ManufacturerID As RalnoRo.WinForms.Controls.Grids.GridColumn

            Public Shared Property ManufacturerName As RalnoRo.WinForms.Controls.Grids.GridColumn

            Public Shared Property IsActive As RalnoRo.WinForms.Controls.Grids.GridColumn

            Public Shared Property DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        End Structure

    End Class

    ''' <summary>
    ''' CacheItem is a single module-level value, shared by all code in the assembly that uses
    ''' Grid_DATA.
    ''' </summary>
    Friend Module Grid_DATA
        Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns True only when a cache item is held, its entry still exists in the manufacturer
        ''' data layer and its expiry lies strictly after the current local time.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False

            ' Or evaluates both operands, so CacheExists is called even when the item has already
            ' expired.
            If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Manufacturer.CacheExists(CacheItem.CacheItemID) Or
                CacheItem.ExpiryDateTime <= Date.Now Then
                ' Clearing the item makes later calls return False at the Nothing check, without
                ' asking the data layer again, until a new CacheItem is assigned.
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function
    End Module

End Namespace
