' Builds the definition of the cab type list screen: header labels, one grid tab with Save and
' Cancel buttons, the grid column definitions and the grid itself. Everything is created in the
' constructor and exposed through the IFields properties. Column definitions are stored in shared
' properties of the Grid_Columns structure. They are all assigned before the Grid is built,
' because the Grid receives only that type. The tab strip is built last from the grid tab and is
' given key handlers using the configuration passed in.
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security

Namespace CabType.List

	Public Class Fields
		Implements IFields

#Region " Member Variables "

		''' <summary>
		''' Kept from the constructor; in this class it is used only to set up the tab strip's key
		''' handlers.
		''' </summary>
		Private ReadOnly _cfg As Configuration
#End Region

		Public Sub New(configuration As Configuration)
			_cfg = configuration

			' Set some header defaults
			HeaderPanelTitleLabel = New Label() With {
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False),
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Cab Types"
			}
			HeaderPanelSubTitleLabel = New Label() With {
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False),
				.ForeColor = System.Drawing.Color.Yellow
			}
			' The user's name and role are read once here, so this caption does not follow a later
			' change of user for this instance.
			HeaderPanelUserInfoLabel = New Label() With {
				.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
				.AutoSize = False,
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False),
				.ForeColor = System.Drawing.Color.White,
				.TextAlignment = System.Drawing.ContentAlignment.TopRight
			}

			' Grid : Create tab
			GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {
				.Name = "Grid",
				.Caption = "Cab Types"
			}
			' The tab and the Save button get the Admin security group, but the Cancel button gets
			' no security group in this constructor.
			GridTab.ControlPermissions.SecurityGroup = "Admin"
			GridCancelButton = New Button With {
				.Caption = "&Cancel",
				.Height = 29,
				.DefaultTabStop = False
			}
			GridSaveButton = New Button With {
				.IsDataAction = True,
				.Caption = "&Save",
				.Height = 29,
				.DefaultTabStop = False
			}
			GridSaveButton.ControlPermissions.SecurityGroup = "Admin"

			' Grid : Set columns
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing,
				Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
				Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Like COLUMN_ISVALID above, these row-state and error columns are text columns with
			' PermissionType.Hidden; only COLUMN_ERRORBUTTON differs, pinned left with 21 as its
			' fourth argument.
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing,
				Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
				Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing,
				Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
				Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing,
				Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
				Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21,
				Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False,
				Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing,
				Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
				Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The id column is hidden and typed Integer; its field name is also the third argument
			' to the Grid constructor below.
			Grid_Columns.CabTypeID = New GridColumn(ZALRONOR.Common.DAL.Silos.CabType.Fields.CABTYPEID, ColumnType.Integer, Nothing, Nothing,
				Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
				Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Only the name column passes True in the tenth argument and 25 in the eleventh; like
			' the other visible columns it names Admin as its group.
			Grid_Columns.CabTypeName = New GridColumn(ZALRONOR.Common.DAL.Silos.CabType.Fields.CABTYPENAME, ColumnType.Text, "Cab Type", Nothing,
				Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Configure, False, False, False, True,
				25, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing,
				System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The checkbox column is centred and is the only column with True in the eighteenth
			' argument.
			Grid_Columns.IsActive = New GridColumn(ZALRONOR.Common.DAL.Silos.CabType.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60,
				Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Configure, False, False, False, False,
				Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, True,
				System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The delete column is pinned right and is the only column with True in the eighth
			' argument; its name is not a data field, unlike the three columns above.
			Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.DeleteButton, "X", 21,
				Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Configure, False, True, False, False,
				Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing,
				System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Grid grid...
			Grid = New Grid("Grid", GetType(Grid_Columns), ZALRONOR.Common.DAL.Silos.CabType.Fields.CABTYPEID,
				PermissionType.Configure, False, False, False, False, True, False, "Admin", True,
				Nothing, Nothing, Nothing, False, False)

			' Grid tabs
			Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
			' The strip holds only GridTab and is given "Grid", the same string as GridTab's Name.
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub

		''' <summary>
		''' These are shared properties, so every Fields instance writes the same column objects,
		''' and the values seen through this type are those from the latest constructor.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn

			Public Shared Property CabTypeID As GridColumn
			Public Shared Property CabTypeName As GridColumn
			Public Shared Property IsActive As GridColumn
			Public Shared Property DeleteButton As GridColumn
		End Structure

#Region " Headers "
		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

		''' <summary>
		''' Nullable, and set to 852 by an initializer that the constructor never overrides.
		''' </summary>
		Public Property AppScreenID As Integer? = 852 Implements IFields.AppScreenID
#End Region

#Region " Tabs "

		''' <summary>
		''' Built at the end of the constructor from GridTab.
		''' </summary>
		Public Property Tabs As TabStrip Implements IFields.Tabs

		' Grid
		Public Property GridTab As Tab
		Public Property GridSaveButton As Button
		Public Property GridCancelButton As Button

		Public Property Grid As Grid
#End Region

	End Class

End Namespace
