' Builds the controls for a single-tab screen that edits dimension types in one grid: header
' labels, the tab, Save and Cancel buttons, and the grid's column definitions. The constructor
' works in a fixed order: it assigns the column definitions to the shared Grid_Columns properties,
' then constructs the Grid with that type, then builds the tab strip from the tab and applies the
' configuration's key handlers. A module holds one cache item for the grid data and drops it once
' it has expired or no longer exists. A spawn-parameters class carries a single flag.
Imports System.Drawing.ContentAlignment
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace DimensionType.List
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Kept from the constructor argument; within this class it is used only when the tab strip's
    ''' custom key handlers are set up.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Nullable, with a default of 995 set here.
    ''' </summary>
    Public Property AppScreenID As Integer? = 995 Implements IFields.AppScreenID

    Public Property Tabs As TabStrip Implements IFields.Tabs

    Public Property GridTab As Tab Implements IFields.GridTab
    Public Property GridSaveButton As Button Implements IFields.GridSaveButton

    Public Property GridCancelButton As Button Implements IFields.GridCancelButton

    Public Property Grid As Grid Implements IFields.Grid

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Dimension Types"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The caption joins the current user's display name and role with " - ". It is read once
        ' at construction, so it does not follow a later change of user.
        HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & (WFSV.CurrentUser.UserRole), .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = TopRight}

        GridTab = New Tab With {.Name = "Grid", .Caption = "Dimension Types"}
        ' "Admin" is the security group used throughout this screen: on this tab, the Save button,
        ' the name column, the delete column and the grid itself.
        GridTab.ControlPermissions.SecurityGroup = "Admin"

        ' Unlike Save, Cancel has no security group and is not marked as a data action.
        GridCancelButton = New Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}

        GridSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        GridSaveButton.ControlPermissions.SecurityGroup = "Admin"

        ' The six COLUMN_* bookkeeping columns share the same settings: Text type and Hidden
        ' permission. The only exception is COLUMN_ERRORBUTTON, which has width 21 and is pinned
        ' left.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' This hidden Integer column uses the same field name that is passed to the Grid
        ' constructor below.
        Grid_Columns.DimensionTypeID = New GridColumn(Common.DAL.Silos.DimensionType.Fields.DIMENSIONTYPEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' This is the only column with Edit permission and a header caption, so it is the only
        ' field the user sees and edits.
        Grid_Columns.DimensionTypeName = New GridColumn(Common.DAL.Silos.DimensionType.Fields.DIMENSIONTYPENAME, ColumnType.Text, "Dimension Type", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, 50, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The column name "GRID_DELETEBUTTON" differs from the property name. Width 21 and right
        ' pinning mirror the error button on the left.
        Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 21, PinnedColumnPosition.Right, PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


        Grid = New Grid("Grid", GetType(Grid_Columns), Common.DAL.Silos.DimensionType.Fields.DIMENSIONTYPEID, PermissionType.Edit, False, False, False, False, False, False, "Admin", True, Nothing, Nothing, Nothing, False, False)

        ' The selected-tab argument "Grid" matches GridTab.Name, the only tab in the list.
        Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' The properties are Shared, so each new Fields instance overwrites the columns seen by every
    ''' other instance.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property DimensionTypeID As GridColumn
        Public Shared Property DimensionTypeName As GridColumn
        Public Shared Property DeleteButton As GridColumn
    End Structure
End Class

Friend Module Grid_DATA
    Public Property CacheItem As Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Returns False when no item is held. An item counts as expired when its expiry is at or
    ''' before now, so an expiry equal to the current time already fails. Because Or does not
    ''' short-circuit, CacheExists is called even when the item has expired.
    ''' </summary>
    Public Function IsValid() As Boolean
        If (CacheItem Is Nothing) Then
            Return False
        ElseIf (Not Common.Helpers.RENNONOR.DataLayer.DimensionType.CacheExists(CacheItem.CacheItemID)) Or (CacheItem.ExpiryDateTime <= DateTime.Now) Then
            ' Clearing the item makes later calls return False at the first check until a new
            ' CacheItem is assigned.
            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function
End Module

Public Class SpawnParameters
    Implements ISpawnParameters

    ''' <summary>
    ''' Defaults to False until a caller sets it.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

End Class
End Namespace
