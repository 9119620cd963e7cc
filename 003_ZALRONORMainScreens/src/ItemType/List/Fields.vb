' Builds the controls for the item type list screen: header labels, one grid tab, save and cancel
' buttons, the grid's column definitions and the tab strip that holds the tab. The constructor
' fills the shared properties of Grid_Columns first and only then creates the Grid, passing it
' that structure's type, so every Fields instance overwrites the same shared column objects. A
' module keeps one shared cache entry and reports whether it is still usable. A spawn parameters
' class starts with no spawn value.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Main.Screens.ItemType
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition
Imports DLA = ZALRONOR.Common.Helpers.RENNONOR

Namespace ItemType.List

Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Builds every control eagerly in a fixed order. The configuration is kept for the tab strip's
    ''' key handlers, which are wired as the last step.
    ''' </summary>
    Sub New(configuration As ZALRONOR.Main.Screens.ItemType.List.Configuration)

        Me.AppScreenID = 853

        Me._cfg = configuration

        Me.HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Item Types"
        }

        Me.HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        ' The user caption is fixed at construction from the current user's display name and role,
        ' joined as "Name - Role". It does not follow later changes of user.
        Me.HeaderPanelUserInfoLabel = New Label With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25, False, False),
            .ForeColor = Color.White,
            .TextAlignment = System.Drawing.ContentAlignment.TopRight
        }

        Me.GridTab = New Tab With {.Name = "Grid", .Caption = "Item Types"}
        ' The tab and the save button are limited to the "Admin" security group. The cancel button
        ' gets no group, so it is not restricted the same way.
        Me.GridTab.ControlPermissions.SecurityGroup = "Admin"

        Me.GridCancelButton = New Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}

        Me.GridSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        Me.GridSaveButton.ControlPermissions.SecurityGroup = "Admin"

        ' These six bookkeeping columns are text columns with PermissionType.Hidden. They hold row
        ' state such as validity, change, deletion and error information rather than item type
        ' data.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is the only bookkeeping column pinned to the left. Like the others in this group it
        ' is hidden.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The ItemTypeID and SortOrder columns take their names from the data layer's field
        ' constants, so they stay in line with it. Both are hidden numeric columns.
        Grid_Columns.ItemTypeID = New GridColumn(ZALRONOR.Common.DAL.Silos.ItemType.Fields.ITEMTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SortOrder = New GridColumn(ZALRONOR.Common.DAL.Silos.ItemType.Fields.SORTORDER, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Only the name and active columns are visible data. Both are editable and tied to the
        ' "Admin" group.
        Grid_Columns.ItemTypeName = New GridColumn(ZALRONOR.Common.DAL.Silos.ItemType.Fields.ITEMTYPENAME, ColumnType.Text, "Item Type", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, 25, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsActive = New GridColumn(ZALRONOR.Common.DAL.Silos.ItemType.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, True, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The delete button column is pinned right and tied to the "Admin" group. Its eighth
        ' argument is True, while it is False for every other column here.
        Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 21, PinnedColumnPosition.Right, PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The up and down sort order buttons are pinned right next to the delete button. Unlike
        ' it, they are given no security group.
        Grid_Columns.COLUMN_SORTORDERUPBUTTON = New GridColumn("COLUMN_SORTORDERUPBUTTON", ColumnType.Button, CStr(Convert.ToChar(581)), 21, PinnedColumnPosition.Right, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_SORTORDERDOWNBUTTON = New GridColumn("COLUMN_SORTORDERDOWNBUTTON", ColumnType.Button, "V", 21, PinnedColumnPosition.Right, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Created after all Grid_Columns properties are set, and given GetType(Grid_Columns)
        ' together with the ITEMTYPEID field name. Any column assigned after this line would come
        ' too late for this constructor call.
        Me.Grid = New Grid("Grid", GetType(Grid_Columns), ZALRONOR.Common.DAL.Silos.ItemType.Fields.ITEMTYPEID, PermissionType.Edit, True, False, False, False, True, False, "Admin", True, Nothing, Nothing, Nothing, False, False)

        ' The strip holds the single grid tab. The "Grid" string matches GridTab.Name.
        Me.Tabs = New TabStrip(New List(Of Tab)({Me.GridTab}), "Grid")
        Me.Tabs.UseCustomKeyHandlers(Me._cfg)

    End Sub

    ''' <summary>
    ''' Assigned once in the constructor and never replaced.
    ''' </summary>
    Private ReadOnly _cfg As ZALRONOR.Main.Screens.ItemType.List.Configuration

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    Public Property AppScreenID As Integer? Implements IFields.AppScreenID

    Public Property Tabs As TabStrip Implements IFields.Tabs

    Public Property GridTab As Tab

    Public Property GridSaveButton As Button

    Public Property GridCancelButton As Button

    Public Property Grid As Grid

    ''' <summary>
    ''' The columns are Shared, so all Fields instances use the same column objects. The values are
    ''' those set by the most recently constructed instance.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property ItemTypeID As GridColumn
        Public Shared Property SortOrder As GridColumn
        Public Shared Property ItemTypeName As GridColumn
        Public Shared Property IsActive As GridColumn

        Public Shared Property DeleteButton As GridColumn

        Public Shared Property COLUMN_SORTORDERUPBUTTON As GridColumn
        Public Shared Property COLUMN_SORTORDERDOWNBUTTON As GridColumn
    End Structure

End Class

''' <summary>
''' Holds one shared cache entry for the grid data. The entry lives for the whole application, not
''' for each screen.
''' </summary>
Friend Module Grid_DATA

    Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Returns True only when an entry is present, the data layer still reports it by CacheItemID
    ''' and its expiry is later than now. A stale entry is cleared here, so the next call returns
    ''' False at once.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        ' VB's Or does not short-circuit, so CacheExists is called and ExpiryDateTime is read on
        ' every check. Because the test uses <=, an entry whose expiry equals Date.Now already
        ' counts as expired.
        If (Not DLA.DataLayer.ItemType.CacheExists(CacheItem.CacheItemID)) Or (CacheItem.ExpiryDateTime <= Date.Now) Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module

''' <summary>
''' Passed when this screen is spawned. It carries only a flag saying whether a spawn value was
''' supplied.
''' </summary>
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' The flag defaults to False, so a screen built with these parameters has no spawn value
    ''' unless a caller sets it.
    ''' </summary>
    Public Sub New()
        Me.HasSpawnCallValue = False
    End Sub
End Class

End Namespace
