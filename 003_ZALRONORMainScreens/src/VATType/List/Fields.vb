' Builds the control definitions for the VAT type list screen: header labels, one grid tab, save
' and cancel buttons, and a grid with its columns. The constructor creates everything in a fixed
' order. The labels come first, then the tab and the buttons, then the column definitions stored
' on the shared Grid_Columns properties. Next comes the Grid, which is handed the Grid_Columns
' type, and last the tab strip that holds the tab. The configuration passed in is stored and used
' only to attach custom key handling to the tab strip. The tab, the save button and several
' columns are tied to the "Admin" security group.
Namespace VATType.List
Public Class Fields : Implements IFields

#Region "Framework Screen Fields"

	''' <summary>
	''' It is assigned first in the constructor so it is ready when the tab strip's key handlers are
	''' attached at the end.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
	Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
	Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
	''' <summary>
	''' This initializer runs when the object is created, before the constructor body; the property
	''' is nullable, so it can later be cleared.
	''' </summary>
	Public Property AppScreenID As Integer? = 793 Implements IFields.AppScreenID

#End Region

	Public Sub New(ByVal configuration As Configuration)
		Me._cfg = configuration

		HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With
		{
			.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
			.ForeColor = Color.White,
			.Caption = "VAT Types"
		}

		' Only font and colour are set here, so the subtitle starts without a caption.
		HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With
		{
			.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
			.ForeColor = Color.Yellow
		}

		' The caption is built once from the current user's display name and role, joined by " -
		' ". Later changes to the current user are not reflected unless this label is rebuilt.
		HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label() With
		{
			.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
			.AutoSize = False,
			.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25),
			.ForeColor = Color.White,
			.TextAlignment = ContentAlignment.TopRight
		}

#Region "Grid Tab"

		' The tab is limited to the Admin security group, as are the save button and the editable
		' columns below.
		GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {
			.Name = "Grid",
			.Caption = "VAT Types"
		}
		GridTab.ControlPermissions.SecurityGroup = "Admin"

#Region "Buttons"

		' Unlike the save button, cancel is not flagged as a data action and has no security
		' group.
		GridCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button()
		GridCancelButton.Caption = "&Cancel"
		GridCancelButton.Height = 29
		GridCancelButton.DefaultTabStop = False

		' The save button is a data action limited to Admin. Both buttons share a height of 29 and
		' are taken out of the default tab order.
		GridSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button()
		GridSaveButton.IsDataAction = True
		GridSaveButton.Caption = "&Save"
		GridSaveButton.Height = 29
		GridSaveButton.DefaultTabStop = False
		GridSaveButton.ControlPermissions.SecurityGroup = "Admin"

#End Region

		' These six bookkeeping columns are named by literal strings and are all text columns.
		' Only the error button column gets extra arguments, which pin it to the left edge.
		Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text)
		Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text)
		Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text)
		Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text)
		Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, , 21, Telerik.WinControls.UI.PinnedColumnPosition.Left)
		Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text)

		' The data columns take their names from the VATType field constants, so they match the
		' data layer's field names. Sort order and ID are numeric with no caption here. Name and
		' active carry captions, edit permission and the Admin group.
		Grid_Columns.SortOrder = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.VATType.Fields.SORTORDER, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric)
		Grid_Columns.VATTypeID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.VATType.Fields.VATTYPEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric)
		Grid_Columns.VATTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.VATType.Fields.VATTYPENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "VAT Type", , , RalnoRo.WinForms.Security.PermissionType.Edit, , , , True, 25, , , "Admin")
		Grid_Columns.IsActive = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.VATType.Fields.ISACTIVE, RalnoRo.WinForms.Controls.Grids.ColumnType.Boolean, "Active?", 60, , RalnoRo.WinForms.Security.PermissionType.Edit, , , , , , , , "Admin", , , , True, ContentAlignment.MiddleCenter)

		' Three button columns are pinned to the right edge: delete, then up and down for the sort
		' order. Only delete names the Admin group; up and down pass edit permission but no group.
		Grid_Columns.DeleteButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_DELETEBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "X", 21, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Edit, , True, , , , , , "Admin")
		Grid_Columns.COLUMN_SORTORDERUPBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_SORTORDERUPBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, Convert.ToChar(581), 21, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Edit)
		Grid_Columns.COLUMN_SORTORDERDOWNBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_SORTORDERDOWNBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "V", 21, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Edit)
		' The grid is built after every Grid_Columns property is assigned. It receives the
		' structure's type rather than the column objects, together with the VAT type ID field
		' name and the Admin group.
		Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), Common.DAL.Silos.VATType.Fields.VATTYPEID, RalnoRo.WinForms.Security.PermissionType.Edit, True, , , , True, , "Admin", True)

#End Region

		' GridTab is the strip's only tab, so it must already exist here. The "Grid" argument
		' matches that tab's Name.
		Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(
		New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({
			GridTab
			}), "Grid")

		' This runs last because it needs both the finished tab strip and the stored
		' configuration.
		Tabs.UseCustomKeyHandlers(Me._cfg)

	End Sub

#Region "Grid Fields"

	''' <summary>
	''' Main data grid
	''' </summary>
	Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid
	Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
	Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab
	Public Property GridSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
	Public Property GridCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

	''' <summary>
	''' The properties are Shared, so the column definitions belong to the type and not to a Fields
	''' instance. Each new Fields replaces them for everything that reads the type.
	''' </summary>
	Friend Structure Grid_Columns
		Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property SortOrder As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property VATTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property VATTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property IsActive As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property COLUMN_SORTORDERUPBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property COLUMN_SORTORDERDOWNBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
	End Structure

#End Region

End Class
End Namespace
