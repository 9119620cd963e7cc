Imports ZALRONOR.Common.DAL
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace ProductionList.Details
  ''' <summary>
  ''' The controls of the production pick list items screen: header, filters, the Main and Report
  ''' tabs, the action buttons and the item grid. The constructor creates them; no data is loaded
  ''' here.
  ''' </summary>
  Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' The constructor stores this so it can pass it to Tabs.UseCustomKeyHandlers as its last step.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
      _cfg = configuration

      ' Header
      HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Production Pick List Items"}
      ' No Caption is given, unlike the title, so the subtitle starts empty.
      HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
      ' The caption is built once, at construction, from WFSV.CurrentUser as "DisplayName -
      ' UserRole"; AutoSize is off, so the text is aligned top right within the size the layout
      ' gives it.
      HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
      .AutoSize = False,
      .Font = StyleHelper.GetFont(8.25F, False, False),
      .ForeColor = Color.White,
      .TextAlignment = ContentAlignment.TopRight}

      ' Both labels read "Filters": this one is horizontal for the expanded panel, and the next is
      ' vertical for the collapsed strip.
      FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
      FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
      ' The collapse ("<<") and expand (">>") buttons come as a pair and match the two Filters
      ' labels.
      FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
      FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
      ' The ampersand in a caption marks the next letter as the access key, giving F for Filter
      ' and L for Clear.
      FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
      FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
      ' The caption starts empty; it is bold, 8-point and yellow, so that validation text stands
      ' out on the header colour.
      Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}
      ' The filter-panel labels get ReadOnlyAllowed as their design permission type, the same as
      ' the filter inputs below.
      FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyAllowed
      FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyAllowed
      Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyAllowed

      'Main Tab
      MainTab = New Tab With {.Name = "Main", .Caption = "Production Pick List Items"}
      ' The tab, the save button, the report tab, the confirm and discard buttons, the grid and
      ' its visible columns all use the "Production List" security group.
      MainTab.ControlPermissions.SecurityGroup = "Production List"
      ' DefaultTabStop is False on both Cancel and Save.
      MainCancelButton = New Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
      ' Save is flagged IsDataAction and Cancel is not; Confirm and Discard are data actions too,
      ' while the two navigation buttons are not.
      MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      MainSaveButton.ControlPermissions.SecurityGroup = "Production List"

      'Report Tab
      ReportTab = New Tab With {.Name = "Report", .Caption = "Report"}
      ReportTab.ControlPermissions.SecurityGroup = "Production List"

      ' The Name values leave out the "Button" suffix that the property names carry.
      ConfirmProductionListButton = New Button With {.Caption = "Confi&rm Pick List", .Name = "ConfirmProductionList", .Height = 29, .IsDataAction = True}
      ConfirmProductionListButton.ControlPermissions.SecurityGroup = "Production List"
      DiscardProductionListButton = New Button With {.Caption = "Disc&ard Pick List", .Name = "DiscardProductionList", .Height = 29, .IsDataAction = True}
      DiscardProductionListButton.ControlPermissions.SecurityGroup = "Production List"
      ' The navigation buttons use the security groups of the screens they open.
      ViewStock_MovementButton = New Button With {.Caption = "Stock H&istory >>", .Name = "ViewStock_Movement", .Height = 29, .IsDataAction = False}
      ViewStock_MovementButton.ControlPermissions.SecurityGroup = "Stock"
      ViewJobProductButton = New Button With {.Caption = "&Bill of Materials >>", .Name = "ViewJobProduct", .Height = 29, .IsDataAction = False}
      ViewJobProductButton.ControlPermissions.SecurityGroup = "Bill of Materials"

      'filters
      ProductTypeIDFilterComboBox = New ComboBox With {.Name = "ProductTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
      ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyAllowed
      ProductTypeIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Product Type:"}
      ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyAllowed

      DBSearchTextFilterTextBox = New NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
      DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyAllowed
      DBSearchTextFilterTextBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Search:"}
      DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyAllowed

      'grid: row-state and error columns first, hidden
      ProductionListItemGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      ProductionListItemGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      ProductionListItemGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      ProductionListItemGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      ProductionListItemGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden)
      ProductionListItemGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)

      ' Both IDs are hidden numeric columns; PRODUCTIONLISTITEMID is also passed as the grid's key
      ' field when the grid is built.
      ProductionListItemGrid_Columns.ProductionListID = New GridColumn(Silos.ProductionListItem.Fields.PRODUCTIONLISTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      ProductionListItemGrid_Columns.ProductionListItemID = New GridColumn(Silos.ProductionListItem.Fields.PRODUCTIONLISTITEMID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)

      ' Product type filters the product list and product the option list (CellEditorInitialised).
      ProductionListItemGrid_Columns.ProductTypeID = New GridColumn(Silos.ProductionListItem.Fields.PRODUCTTYPEID, ColumnType.ComboBox, "Product Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnlyAllowed, False, False, False, True, Nothing, Nothing, Nothing, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.ProductType.Fields.PRODUCTTYPEID, Silos.ProductType.Fields.PRODUCTTYPENAME)
      ' Each combo column ends with its lookup's ID field and name field; for Product these are
      ' Product_SimpleList's PRODUCTID and PRODUCTNAME.
      ProductionListItemGrid_Columns.ProductID = New GridColumn(Silos.ProductionListItem.Fields.PRODUCTID, ColumnType.ComboBox, "Product", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnlyAllowed, False, False, False, True, Nothing, Nothing, Nothing, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.Product_SimpleList.Fields.PRODUCTID, Silos.Product_SimpleList.Fields.PRODUCTNAME)
      ' The tenth argument is False for Product Option, while the other combo columns pass True.
      ProductionListItemGrid_Columns.ProductOptionID = New GridColumn(Silos.ProductionListItem.Fields.PRODUCTOPTIONID, ColumnType.ComboBox, "Product Option", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnlyAllowed, False, False, False, False, Nothing, Nothing, Nothing, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.ProductOption.Fields.PRODUCTOPTIONID, Silos.ProductOption.Fields.PRODUCTOPTIONNAME)
      ' Stock Location, Pick Qty and the delete button are all pinned right, in that order of
      ' creation.
      ProductionListItemGrid_Columns.StockLocationID = New GridColumn(Silos.ProductionListItem.Fields.STOCKLOCATIONID, ColumnType.ComboBox, "Stock Location", Nothing, PinnedColumnPosition.Right, PermissionType.ReadOnlyAllowed, False, False, False, True, Nothing, Nothing, Nothing, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.StockLocation.Fields.STOCKLOCATIONID, Silos.StockLocation.Fields.STOCKLOCATIONNAME)
      ' Pick Qty ranges from 0 to 100000000000.0; the format groups thousands and shows up to
      ' three decimals, so 1234.5 appears as "1,234.5" and 0 as "0".
      ProductionListItemGrid_Columns.ActualItemQty = New GridColumn(Silos.ProductionListItem.Fields.ACTUALITEMQTY, ColumnType.Numeric, "Pick Qty", 90, PinnedColumnPosition.Right, PermissionType.ReadOnlyAllowed, False, False, False, True, Nothing, 0, 100000000000.0, "Production List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3")
      ' The "X" delete column is a 21-pixel button column; its name is not a ProductionListItem
      ' field.
      ProductionListItemGrid_Columns.DeleteButton = New GridColumn("PRODUCTIONLISTITEMGRID_DELETEBUTTON", ColumnType.Button, "X", 21, PinnedColumnPosition.Right, PermissionType.ReadOnlyAllowed, False, True, False, False, Nothing, Nothing, Nothing, "Production List")

      ' Every shared column above must be set before the grid is built from the structure.
      ProductionListItemGrid = New Grid("ProductionListItemGrid", GetType(ProductionListItemGrid_Columns), Silos.ProductionListItem.Fields.PRODUCTIONLISTITEMID, PermissionType.ReadOnlyAllowed, True, True, True, False, False, False, "Production List")

      'tabs
      Tabs = New TabStrip(New List(Of Tab)({MainTab, ReportTab}), "Main")
      ' This call is why the constructor keeps the configuration in _cfg.
      Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

    ''' <summary>
    ''' Shared column objects of the item grid; the grid is given the structure's type.
    ''' </summary>
    Friend Structure ProductionListItemGrid_Columns
      ''' <summary>
      ''' These properties are Shared, so all Fields instances use one set of columns, and
      ''' constructing a new Fields replaces every one of them.
      ''' </summary>
      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn

      Public Shared Property ProductionListID As GridColumn
      Public Shared Property ProductionListItemID As GridColumn
      Public Shared Property ProductTypeID As GridColumn
      Public Shared Property ProductID As GridColumn
      Public Shared Property ProductOptionID As GridColumn
      Public Shared Property StockLocationID As GridColumn
      Public Shared Property ActualItemQty As GridColumn
      Public Shared Property DeleteButton As GridColumn
    End Structure

    ''' <summary>
    ''' The header labels are created in the constructor with their fonts and colours; only the
    ''' title and user info get a caption there.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label
    Public Property HeaderPanelUserInfoLabel As Label

    ''' <summary>
    ''' The filter panel controls are all created in the constructor, and the labels among them get
    ''' ReadOnlyAllowed as their design permission type.
    ''' </summary>
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label

    Public Property Tabs As TabStrip
    Public Property MainTab As Tab
    Public Property ReportTab As Tab

    ''' <summary>
    ''' Save is a data action in the "Production List" security group; Cancel has no security group.
    ''' </summary>
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    ''' <summary>
    ''' Built by DataBinder.ReportTab_BindReport; Nothing until then.
    ''' </summary>
    Public Property Report_TabReport As Global.ZALRONOR.Common.Reports.ProductionListItem.PDF.Report

    ''' <summary>
    ''' Confirm and Discard are data actions in "Production List"; the two navigation buttons use
    ''' the "Stock" and "Bill of Materials" groups.
    ''' </summary>
    Public Property ConfirmProductionListButton As Button
    Public Property DiscardProductionListButton As Button
    Public Property ViewStock_MovementButton As Button
    Public Property ViewJobProductButton As Button

    'filters
    Public Property ProductTypeIDFilterComboBox As ComboBox
    ''' <summary>
    ''' The Product Type filter and its label are paired by name, as are the search box and its
    ''' label.
    ''' </summary>
    Public Property ProductTypeIDFilterComboBox_Label As Label
    Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
    Public Property DBSearchTextFilterTextBox_Label As Label

    'values of the loaded production list
    Public Property ClientID As Integer? = Nothing
    ''' <summary>
    ''' Nullable, so Nothing here is distinct from False; all six of these values start as Nothing.
    ''' </summary>
    Public Property IsUnconfirmed As Boolean? = Nothing
    Public Property JobID As Integer? = Nothing
    Public Property ProductionListFullName As String = Nothing
    Public Property ProductionListID As Integer? = Nothing
    Public Property ProductionListNo As Integer? = Nothing

    ''' <summary>
    ''' Created in the constructor from ProductionListItemGrid_Columns once all its shared columns
    ''' are set.
    ''' </summary>
    Public Property ProductionListItemGrid As Grid

  End Class
End Namespace
