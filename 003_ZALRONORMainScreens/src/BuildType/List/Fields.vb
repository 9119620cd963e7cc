' Builds, in one constructor, the controls that the build type list screen exposes through
' IFields: header labels, a tab strip with a single grid tab, save and cancel buttons, and the
' grid with its column definitions. The columns live as shared properties of the nested
' Grid_Columns structure, so they are assigned before the grid is created and handed that
' structure's type. The grid tab, the save button, the editable columns and the grid itself all
' name Admin as their security group. The stored configuration is used only to attach custom key
' handlers once the tab strip exists.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms.Allowable.Base
Imports RalnoRo.WinForms.Allowable.Commands
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Base.Interfaces
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security

Namespace BuildType.List
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Set from the constructor argument, and read in this class only by the
        ''' UseCustomKeyHandlers call.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The properties are Shared, so constructing another Fields replaces the column objects
        ''' seen through this structure by every instance.
        ''' </summary>
        Friend Structure Grid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property BuildTypeID As GridColumn
            Public Shared Property BuildTypeName As GridColumn
            Public Shared Property IsActive As GridColumn

            Public Shared Property DeleteButton As GridColumn

        End Structure

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Nullable, and this screen starts it at 850; a caller may still set it to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 850 Implements IFields.AppScreenID

        Public Property Tabs As TabStrip

        Public Property GridTab As Tab

        Public Property GridSaveButton As Button

        Public Property GridCancelButton As Button

        Public Property Grid As Grid

        Public Sub New(ByVal configuration As Configuration)

            _cfg = configuration

            Me.HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Build Types"
            }
            Me.HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }
            ' The caption is composed once, at construction, as the current user's display name, a
            ' spaced hyphen and the role, so it does not follow later changes to that user.
            Me.HeaderPanelUserInfoLabel = New Label With {
                .Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25!, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            Me.GridTab = New Tab With {
                .Name = "Grid",
                .Caption = "Build Types"
            }
            ' The same Admin string is repeated on the tab, the save button, the editable columns
            ' and the grid, so changing the group means changing each occurrence.
            Me.GridTab.ControlPermissions.SecurityGroup = "Admin"

            ' Unlike the save button, the cancel button is given no security group.
            Me.GridCancelButton = New Button With {
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Of the two buttons, only this one is flagged as a data action.
            Me.GridSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            Me.GridSaveButton.ControlPermissions.SecurityGroup = "Admin"

            ' The COLUMN_ bookkeeping columns are plain text with Inherit permission; among them
            ' only the error button column differs, being pinned left and given 21 where the
            ' others pass Nothing.
            Fields.Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The key column takes its name from the BuildType silo field constant and uses the
            ' KeyField type; the same constant is passed to the Grid below as its key.
            Fields.Grid_Columns.BuildTypeID = New GridColumn(ZALRONOR.Common.DAL.Silos.BuildType.Fields.BUILDTYPEID, ColumnType.KeyField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Only the two data columns after the key use Edit permission, and each carries a
            ' caption and the Admin group.
            Fields.Grid_Columns.BuildTypeName = New GridColumn(ZALRONOR.Common.DAL.Silos.BuildType.Fields.BUILDTYPENAME, ColumnType.Text, "Build Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, 25, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.IsActive = New GridColumn(ZALRONOR.Common.DAL.Silos.BuildType.Fields.ISACTIVE, ColumnType.ImageCheckBox, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, True, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Named by a literal string rather than a silo field constant, this column is pinned
            ' right, opposite the error button pinned left, and is the only column given True as
            ' its eighth argument.
            Fields.Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.DeleteButton, "X", 21, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The grid receives the Grid_Columns type rather than column objects, so every column
            ' above must be assigned first; created earlier, the grid would get a type whose
            ' shared properties are still Nothing.
            Me.Grid = New Grid("Grid", GetType(Fields.Grid_Columns), ZALRONOR.Common.DAL.Silos.BuildType.Fields.BUILDTYPEID, PermissionType.Edit, False, False, False, False, True, False, "Admin", True, Nothing, Nothing, Nothing, False, False)

            ' The second argument, "Grid", matches GridTab.Name, and GridTab is the strip's only
            ' tab.
            Me.Tabs = New TabStrip(New List(Of Tab)(New Tab() {GridTab}), "Grid")
            ' Must follow the assignment above, because the call is made on the new Tabs instance.
            Me.Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

    End Class
End Namespace
