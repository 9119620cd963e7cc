' Builds the controls for a vehicle model list screen: a header with title, subtitle and
' current-user labels, one tab with Save and Cancel buttons, and an editable grid. The constructor
' keeps the configuration and puts the tab and the Save button in the "Admin" security group. It
' then fills the shared column properties of Grid_Columns before building the grid from that type,
' and only after that creates the tab strip and its key handlers. Because the columns are Shared,
' each new instance replaces the columns seen by every other instance.
Namespace VehicleModel.List
	Public Class Fields:Implements RalnoRo.WinForms.Interfaces.IFields
	
		Private ReadOnly _cfg as Configuration
		
		#Region "Header Fields"
		
			Public Property HeaderPanelTitleLabel As New RalnoRo.WinForms.Controls.Labels.Label With{
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
				.ForeColor = Color.White,
				.Caption = "Vehicle Model"
			}
			Public Property HeaderPanelSubTitleLabel As New RalnoRo.WinForms.Controls.Labels.Label With{
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12),
				.ForeColor = Color.Yellow
			}
			''' <summary>
			''' The caption is read from the current user when the instance is created, so a later
			''' change of user does not update this label.
			''' </summary>
			Public Property HeaderPanelUserInfoLabel As New RalnoRo.WinForms.Controls.Labels.Label With{
				.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " + RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
				.AutoSize = False,
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False),
				.ForeColor = Color.White,
				.TextAlignment = ContentAlignment.TopRight 
			}
			Public Property AppScreenID As Integer? = 856
		#End Region
		
		#Region "Tabs"
	
			Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
			Public Property GridTab As New RalnoRo.WinForms.Layout.Tabs.Tab With 
			{
					.Name = "Grid",
					.Caption = "Vehicle Model"
			}
			''' <summary>
			''' Only Save is marked as a data action and given a security group in the constructor;
			''' Cancel is left without either.
			''' </summary>
			Public Property GridSaveButton As New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction  = true, .Caption  = "&Save", .Height = 29, .DefaultTabStop = False}
			Public Property GridCancelButton As New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
		
		#End Region
		
			''' <summary>
			''' The grid reads its column layout from this type through GetType at construction, so
			''' every property here must be assigned before Grid is created.
			''' </summary>
			Friend Structure Grid_Columns
				Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
				Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
				Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
				Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
				Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
				Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
				Public Shared Property VehicleModelID As RalnoRo.WinForms.Controls.Grids.GridColumn
				Public Shared Property ManufacturerID As RalnoRo.WinForms.Controls.Grids.GridColumn
				Public Shared Property VehicleModelName As RalnoRo.WinForms.Controls.Grids.GridColumn
				Public Shared Property IsActive As RalnoRo.WinForms.Controls.Grids.GridColumn
				Public Shared Property DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn
			End Structure
			Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid
		
		Public Sub New(configuration as Configuration)
			_cfg = configuration
			GridTab.ControlPermissions.SecurityGroup = "Admin"
			GridSaveButton.ControlPermissions.SecurityGroup = "Admin"
			Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text)
			Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text)
			Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text)
			Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text)
			' The error button column is pinned to the left with a width of 21, so it stays
			' visible while the row scrolls sideways.
			Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, , 21, Telerik.WinControls.UI.PinnedColumnPosition.Left)
			Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text)
			' Key columns use the DAL field names of VehicleModel, so grid columns line up with
			' the data fields by name.
			Grid_Columns.VehicleModelID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.VehicleModel.Fields.VEHICLEMODELID, RalnoRo.WinForms.Controls.Grids.ColumnType.RowHeader)
			' The last two arguments name the Manufacturer ID and name fields, which this list
			' column draws its choices from.
			Grid_Columns.ManufacturerID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.VehicleModel.Fields.MANUFACTURERID, RalnoRo.WinForms.Controls.Grids.ColumnType.List, "Manufacturer", , , RalnoRo.WinForms.Security.PermissionType.Edit, False, False, False, True, , , , "Admin", , , , , , Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERID, Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME)
			Grid_Columns.VehicleModelName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.VehicleModel.Fields.VEHICLEMODELNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Vehicle Model", , , RalnoRo.WinForms.Security.PermissionType.Edit, False, False, False, True, 25, , , "Admin")
			Grid_Columns.IsActive = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.VehicleModel.Fields.ISACTIVE, RalnoRo.WinForms.Controls.Grids.ColumnType.Boolean, "Active?", 60, , RalnoRo.WinForms.Security.PermissionType.Edit, False, False, False, False, , , , "Admin", , , , True, ContentAlignment.MiddleCenter)
			' The delete column has no DAL field, so it takes its own key, and it is pinned right
			' with a width of 21.
			Grid_Columns.DeleteButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_DELETEBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "X", 21, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Edit, False, True, False, False, , , , "Admin")
			' Must follow the column assignments above, because the grid is handed
			' GetType(Grid_Columns) and is keyed on the VEHICLEMODELID field.
			Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), Common.DAL.Silos.VehicleModel.Fields.VEHICLEMODELID, RalnoRo.WinForms.Security.PermissionType.Edit, False, False, False, False, True, False, "Admin", True, Nothing, Nothing, Nothing, False, False)
			' "Grid" matches GridTab's Name, and GridTab is the only tab in the strip.
			Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({GridTab}), "Grid")
			' This runs after Tabs exists because the handlers are attached to the strip and need
			' the stored configuration.
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub
		
	End Class
End Namespace
