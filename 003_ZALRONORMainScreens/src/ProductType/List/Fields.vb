' Builds the controls for an editable product-type list screen and keeps a module-level cache
' marker for its grid data. The constructor creates the header labels, one tab, the save and
' cancel buttons and every grid column, then the Grid and the TabStrip. The columns must be
' assigned before the Grid is built, because the Grid is handed the Grid_Columns type that holds
' them. Grid_DATA holds one CacheItem for the whole application and drops it once it has expired
' or is gone. SpawnParameters carries a single flag that defaults to False.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security

Namespace ProductType.List
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' The constructor runs in a fixed order: columns first, then the Grid that reads them, then
    ''' the TabStrip that wraps GridTab, and finally the key handlers that need _cfg.
    ''' </summary>
    Sub New(configuration As Configuration)
        AppScreenID = 2264
        ' _cfg must be set here, before Tabs.UseCustomKeyHandlers reads it at the end of the
        ' constructor.
        _cfg = configuration

        Me.HeaderPanelTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(14, , False),
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Product Types"
        }

        Me.HeaderPanelSubTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(12),
            .ForeColor = System.Drawing.Color.Yellow
        }

        ' The caption is composed once, from the user current at construction, so it does not
        ' follow a later change of user.
        HeaderPanelUserInfoLabel = New Label() With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25),
            .ForeColor = System.Drawing.Color.White,
            .TextAlignment = System.Drawing.ContentAlignment.TopRight
        }

        Me.GridTab = New Tab With {
            .Name = "Grid",
            .Caption = "Product Types"
        }

        ' Only the "Admin" security group is named on the tab, and the same group is repeated on
        ' the save button, the editable columns and the Grid.
        Me.GridTab.ControlPermissions.SecurityGroup = "Admin"

        GridCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .Caption = "&Cancel",
            .Height = 29,
            .DefaultTabStop = False
        }

        ' Unlike the cancel button, save is flagged as a data action and is bound to the "Admin"
        ' group below.
        GridSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }
        GridSaveButton.ControlPermissions.SecurityGroup = "Admin"

        ' The six COLUMN_* entries are hidden text columns built from the same argument list. They
        ' differ only in COLUMN_ERRORBUTTON, which has a width of 21 and is pinned to the left.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The key column is hidden. Its field name is also passed to the Grid constructor below as
        ' the Grid's key.
        Grid_Columns.ProductTypeID = New GridColumn(ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPEID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' This is the only column with True in the tenth argument and 25 in the eleventh. It is
        ' editable (PermissionType.Update) under the "Admin" group.
        Grid_Columns.ProductTypeName = New GridColumn(ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPENAME, ColumnType.Text, "Product Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Update, False, False, False, True, 25, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf splits the header over two lines so that it fits the 60-wide column.
        Grid_Columns.HasProductOption = New GridColumn(ZALRONOR.Common.DAL.Silos.ProductType.Fields.HASPRODUCTOPTION, ColumnType.CheckBox, "Product" & vbCrLf & "Options?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Update, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, False, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This has the same arguments as HasProductOption apart from the caption and the
        ' eighteenth argument, which is True here and False there.
        Grid_Columns.IsActive = New GridColumn(ZALRONOR.Common.DAL.Silos.ProductType.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Update, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, True, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The button column has the caption "X", is 21 wide and is pinned to the right. Only this
        ' column has True in the eighth argument.
        Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 21, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Update, False, True, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The Grid needs Grid_Columns to be filled already, so it must stay after all the column
        ' assignments.
        Grid = New Grid("Grid", GetType(Grid_Columns), ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPEID, PermissionType.Update, False, False, False, False, True, False, "Admin", True, Nothing, Nothing, Nothing, False, False)

        ' "Grid" matches GridTab.Name, which ties the strip's second argument to its only tab.
        Tabs = New TabStrip(New System.Collections.Generic.List(Of Tab)({GridTab}), "Grid")

        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    Public Property AppScreenID As Integer? Implements IFields.AppScreenID

    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property GridSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property GridCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    Public Property Grid As Grid

    ''' <summary>
    ''' The value is set only in the constructor and is read by the key-handler setup.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' All members are Shared, so every new Fields instance replaces the column objects that
    ''' earlier instances and their Grids refer to.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn

        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property ProductTypeID As GridColumn

        Public Shared Property ProductTypeName As GridColumn
        Public Shared Property HasProductOption As GridColumn
        Public Shared Property IsActive As GridColumn
        Public Shared Property DeleteButton As GridColumn
    End Structure

End Class

Module Grid_DATA

    ''' <summary>
    ''' This is one value for the whole application, not one per screen. IsValid sets it to Nothing
    ''' when the cached data can no longer be used.
    ''' </summary>
    Public Property CacheItem As CacheItem

    ''' <summary>
    ''' Checks to see if there is a valid Cache ID present.
    ''' </summary>
    Public Function IsValid() As Boolean

        ' With no cache item, IsValid returns False without calling the data layer.
        If CacheItem Is Nothing Then
            Return False
        End If

        ' OrElse checks the expiry only when the cache still exists. An expiry equal to Date.Now
        ' already counts as expired, so an item expiring at 10:00:00 fails at exactly 10:00:00.
        If Not (ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductType.CacheExists(CacheItem.CacheItemID)) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
            ' Clearing the item makes later calls stop at the Nothing check until a new CacheItem
            ' is assigned.
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function
End Module


''' <summary>
''' SpawnParameters implements ISpawnParameters with a single flag and nothing more.
''' </summary>
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
        Get
            Return m_HasSpawnCallValue
        End Get
        Set(value As Boolean)
            m_HasSpawnCallValue = value
        End Set
    End Property
    ''' <summary>
    ''' The flag is False until a caller sets it, so a fresh instance reports that no spawn call
    ''' value is present.
    ''' </summary>
    Private m_HasSpawnCallValue As Boolean = False
End Class
End Namespace
