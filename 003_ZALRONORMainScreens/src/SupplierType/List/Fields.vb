' Builds the controls for a supplier-type list screen: header labels, one tab holding an editable
' grid, and save and cancel buttons. The constructor fills the shared column properties of
' Grid_Columns first, then creates the Grid from GetType(Grid_Columns), keyed on the supplier type
' ID field. The tab, the save button, the grid and most editable columns are tied to the "Admin"
' security group. Grid_DATA keeps one cache item at module level, and IsValid drops it once its
' cache is gone or expired. SpawnParameters carries a single flag that starts False.
Imports RalnoRo.WinForms


Namespace SupplierType.List

	Public Class Fields : Implements IFields

#Region "CONSTRUCTOR AND SETUP"

		''' <summary>
		''' The order of steps matters: the columns must exist before the Grid is built, and GridTab
		''' must exist before the TabStrip that holds it. The stored configuration is used only for
		''' the TabStrip's key handlers at the end.
		''' </summary>
		Sub New(configuration As Configuration)
			_cfg = configuration

			HeaderPanelTitleLabel = New Controls.Labels.Label With {
				.Font = Helpers.StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White,
				.Caption = "Supplier Types"
			}

			HeaderPanelSubTitleLabel = New Controls.Labels.Label With {
				.Font = Helpers.StyleHelper.GetFont(12, False, False),
				.ForeColor = Color.Yellow
			}

			' The caption is read once from the current user here, as display name, a dash and
			' role, and is not refreshed by this class later.
			HeaderPanelUserInfoLabel = New Controls.Labels.Label With {
			.Caption = Settings.WFSV.CurrentUser.DisplayName + " - " + Settings.WFSV.CurrentUser.UserRole,
			.AutoSize = False,
			.Font = Helpers.StyleHelper.GetFont(8.25, False, False),
			.ForeColor = Color.White,
			.TextAlignment = ContentAlignment.TopRight
		}


			'Tabs
			GridTab = New Layout.Tabs.Tab With {
				.Name = "Grid",
				.Caption = "Supplier Types"
			}
			' Only the tab, not the cancel button, is tied to the "Admin" group.
			GridTab.ControlPermissions.SecurityGroup = "Admin"

			GridCancelButton = New Controls.Buttons.Button With {
				.Caption = "&Cancel",
				.Height = 29,
				.DefaultTabStop = False
			}

			GridSaveButton = New Controls.Buttons.Button With {
				.IsDataAction = True,
				.Caption = "&Save",
				.Height = 29,
				.DefaultTabStop = False
			}
			' Save carries the same "Admin" restriction as the tab, while Cancel above has none,
			' so any user can always back out of edits.
			GridSaveButton.ControlPermissions.SecurityGroup = "Admin"

			'************************************************ DATA GRID ************************************************
			Grid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.RadTextBoxColumn, Nothing, Nothing,
							  Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Everyone,
							  False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
							  ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.RadTextBoxColumn, Nothing, Nothing,
							  Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Everyone,
							  False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
							  ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.RadTextBoxColumn, Nothing, Nothing,
							  Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Everyone,
							  False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
							  ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.RadTextBoxColumn, Nothing, Nothing,
							  Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Everyone,
							  False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
							  ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Of the six COLUMN_* columns, only this one is pinned left and given 21 in the fourth
			' argument, the same value the delete button uses.
			Grid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.RadTextBoxColumn, Nothing, 21,
							  Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Everyone,
							  False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
							  ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.RadTextBoxColumn, Nothing, Nothing,
							  Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Everyone,
							  False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
							  ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The field name comes from the data layer, and it is the same key field passed to the
			' Grid constructor below, so the two must stay in step.
			Grid_Columns.SupplierTypeID = New Controls.Grids.GridColumn(Common.DAL.Silos.SupplierType.Fields.SUPPLIERTYPEID, Controls.Grids.ColumnType.DistributedKeyColumn, Nothing, Nothing,
							  Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Everyone,
							  False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
							  ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Unlike the other data columns, this one passes True in the tenth argument and 25 in
			' the eleventh. Its permission type is SecurityGroup with "Admin", so access follows
			' that group rather than Everyone.
			Grid_Columns.SupplierTypeName = New Controls.Grids.GridColumn(Common.DAL.Silos.SupplierType.Fields.SUPPLIERTYPENAME, Controls.Grids.ColumnType.RadTextBoxColumn,
							  "Supplier Type", Nothing,
							  Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.SecurityGroup,
							  False, False, False, True, 25, Nothing, Nothing, "Admin", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
							  ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' A checkbox column with the caption "Active?" and centred content, also limited to
			' "Admin".
			Grid_Columns.IsActive = New Controls.Grids.GridColumn(Common.DAL.Silos.SupplierType.Fields.ISACTIVE, Controls.Grids.ColumnType.RadCheckBoxColumn,
							  "Active?", 60,
							  Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.SecurityGroup,
							  False, False, False, False, Nothing, Nothing, Nothing, "Admin", Controls.Grids.ColumnSummaryType.None, Nothing, False, True,
							  ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Its name is a literal here, but Grid_Buttons exposes Constants.GRID_DELETEBUTTON for
			' comparisons, so this literal and that constant must agree.
			Grid_Columns.DeleteButton = New Controls.Grids.GridColumn("GRID_DELETEBUTTON", Controls.Grids.ColumnType.RadButtonColumn, "X",
							  21,
							  Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.SecurityGroup,
							  False, True, False, False, Nothing, Nothing, Nothing, "Admin", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
							  ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The Grid is created only after every Grid_Columns property has been assigned, so
			' they are all set by the time it receives the type. Its key field matches the
			' SupplierTypeID column above.
			Grid = New Controls.Grids.Grid("Grid", GetType(Grid_Columns), Common.DAL.Silos.SupplierType.Fields.SUPPLIERTYPEID,
							  RalnoRo.WinForms.Security.PermissionType.SecurityGroup, False, False, False, False, True, False, "Admin", True,
							  Nothing, Nothing, Nothing, False, False)

			' The second argument, "Grid", matches GridTab.Name.
			Tabs = New Layout.Tabs.TabStrip(New List(Of Layout.Tabs.Tab) From {GridTab}, "Grid")

			Tabs.UseCustomKeyHandlers(_cfg)

		End Sub

#End Region

#Region "INTERFACE IMPLEMENTATION"

		Public Property HeaderPanelTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

		Public Property AppScreenID As Integer? = 2291 Implements IFields.AppScreenID

#End Region


#Region "Grid Tab"

		Property Tabs As Layout.Tabs.TabStrip
		Property GridTab As Layout.Tabs.Tab
		Property GridSaveButton As Controls.Buttons.Button
		Property GridCancelButton As Controls.Buttons.Button
		Property Grid As Controls.Grids.Grid
#End Region

		''' <summary>
		''' It is assigned only in the constructor.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' These properties are Shared, so every new Fields instance overwrites the columns set by
		''' the previous one.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
			Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn

			Public Shared Property SupplierTypeID As Controls.Grids.GridColumn
			Public Shared Property SupplierTypeName As Controls.Grids.GridColumn
			Public Shared Property IsActive As Controls.Grids.GridColumn

			Public Shared Property DeleteButton As Controls.Grids.GridColumn

		End Structure

		''' <summary>
		''' The tab names the business logic compares with Tabs.SelectedTab.
		''' </summary>
		Friend Structure Tabs_Tab
			Public Const Grid As String = TAB_GRID
		End Structure

		''' <summary>
		''' The grid button names that ButtonClick receives.
		''' </summary>
		Friend Structure Grid_Buttons
			Public Const GRID_DELETEBUTTON As String = Constants.GRID_DELETEBUTTON
		End Structure

	End Class

	''' <summary>
	''' Module members are shared across the whole program, so one CacheItem serves every instance
	''' of the screen.
	''' </summary>
	Module Grid_DATA
		Public Property CacheItem As Common.DAL.Framework.CacheItem

		''' <summary>
		''' IsValid can change state as well as report it. It returns False when no item is held. If
		''' the data layer no longer has the cache, or the expiry is not later than now, it clears
		''' CacheItem and returns False. For example, an expiry of 10:00 checked at exactly 10:00
		''' counts as expired. Because Or does not short-circuit, CacheExists is called even when
		''' the date alone would decide the result.
		''' </summary>
		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then Return False

			If Not Common.Helpers.RENNONOR.DataLayer.SupplierType.CacheExists(CacheItem.CacheItemID) _
						Or CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			End If

			Return True
		End Function

	End Module

	''' <summary>
	''' Spawn parameters for this screen carry only the flag that says whether a spawn call value is
	''' present.
	''' </summary>
	Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

		Public Property HasSpawnCallValue As Boolean Implements Interfaces.ISpawnParameters.HasSpawnCallValue

		Public Sub New()
			' A new instance reports no spawn call value until a caller sets the flag.
			HasSpawnCallValue = False
		End Sub
	End Class

End Namespace
