' Builds every control a supplier list screen exposes, all in one constructor: header labels,
' filter-panel buttons and headings, a single tab, an add button, three filter inputs with caption
' labels, and a grid with its column definitions. The constructor assigns every property once,
' with fixed captions, fonts and sizes. The grid columns are Shared properties on the nested
' Grid_Columns structure. The constructor fills them before it passes that structure's type to the
' Grid, so the order of steps matters, and each new instance replaces the columns for every
' instance. The tab strip is built last, from GridTab, and receives the configuration passed in.
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace Supplier.List

    Public Class Fields
        Implements IFields
        ''' <summary>
        ''' The tab strip is given this in the last constructor step. It is readonly, so the
        ''' reference stays fixed for the instance's lifetime.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Runs straight through with no branches. The only outside inputs are the configuration
        ''' and the current user read for the user-info label.
        ''' </summary>
        Sub New([configuration] As Configuration)
            ' A nullable integer that IFields exposes; here it is always set to the same fixed
            ' value.
            AppScreenID = 2261
            _cfg = configuration

            '
            ' Header
            '
            HeaderPanelTitleLabel = New Labels.Label With {
                .Font = StyleHelper.GetFont(14.0F, False, False),
                .ForeColor = Color.White,
                .Caption = "Suppliers"}
            ' Unlike the other two header labels, no caption is given, so this class leaves the
            ' subtitle without text.
            HeaderPanelSubTitleLabel = New Labels.Label With {
                .Font = StyleHelper.GetFont(12.0F, False, False),
                .ForeColor = Color.Yellow}
            ' The caption is concatenated once, at construction, from the current user's display
            ' name and role joined by " - ". A later change of current user does not update this
            ' label.
            HeaderPanelUserInfoLabel = New Labels.Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25F, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight}
            '
            ' Filters
            '
            FilterPanelExpandedFilterLabel = New Labels.Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14.0F, False, False),
                .ForeColor = Color.White}
            ' Same caption, font and color as the expanded heading; only its vertical text
            ' orientation differs.
            FilterPanelCollapsedFilterLabel = New Labels.Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14.0F, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical}
            ' All four filter-panel buttons, like the Add Supplier button, use height 29, while
            ' the filter inputs below use 23.
            FilterPanelCollapseButton = New Buttons.Button With {
                .Caption = "<<",
                .Height = 29}
            FilterPanelExpandButton = New Buttons.Button With {
                .Caption = ">>",
                .Height = 29}
            FilterPanelFilterButton = New Buttons.Button With {
                .Caption = "&Filter",
                .Height = 29}
            FilterPanelClearButton = New Buttons.Button With {
                .Caption = "C&lear",
                .Height = 29}
            Filter_ValidationLabel = New Labels.Label With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8.0F, True, False),
                .ForeColor = Color.FromArgb(255, 247, 91)}
            ' The two filter headings and the validation label get the Readable design permission,
            ' the same setting every filter input and its label receives below.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Readable
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Readable
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Readable
            '
            ' Supplier Screen Tabs
            '
            GridTab = New Layout.Tabs.Tab With {
               .Name = "Grid",
               .Caption = "Suppliers"}
            ' The same "Suppliers" security group literal is repeated on this tab, the Add
            ' Supplier button, the visible grid columns and the Grid itself.
            GridTab.ControlPermissions.SecurityGroup = "Suppliers"
            '
            ' From the Grid Tab
            '
            AddSupplierButton = New Buttons.Button With {
            .Caption = "&Add Supplier",
            .Name = "AddSupplier",
            .Height = 29,
            .IsDataAction = True
            }
            ' The Add Supplier button built above is the only control here flagged IsDataAction,
            ' and it gets a security group rather than a design permission.
            AddSupplierButton.ControlPermissions.SecurityGroup = "Suppliers"

            ' Each filter is a pair: an input with IsFilter set and a Name equal to its property
            ' name, followed by a white caption label, both marked Readable.
            SupplierTypeIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {
                .Name = "SupplierTypeIDFilterComboBox",
                .IsFilter = True,
                .Height = 23}
            SupplierTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Readable
            SupplierTypeIDFilterComboBox_Label = New Labels.Label With {
                .ForeColor = Color.White,
                .Caption = "Supplier Type:"}
            SupplierTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Readable
            DBSearchTextFilterTextBox = New Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "DBSearchTextFilterTextBox",
                .IsFilter = True,
                .Height = 23}
            DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Readable
            DBSearchTextFilterTextBox_Label = New Labels.Label With {
                .ForeColor = Color.White,
                .Caption = "Search:"}
            DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Readable
            IsActiveFilterCheckBox = New Controls.CheckBoxes.CheckBox With {
                .Name = "IsActiveFilterCheckBox",
                .IsFilter = True,
                .Height = 23}
            IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Readable
            IsActiveFilterCheckBox_Label = New Labels.Label With {
                .ForeColor = Color.White,
                .Caption = "Active Only?:"}
            IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Readable
            '
            ' Grid Columns
            '
            Grid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The six COLUMN_ columns, starting with COLUMN_ISVALID above, are all Text columns
            ' with Hidden permission, named by literal strings rather than Supplier_List.Fields
            ' constants.
            Grid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only bookkeeping column pinned left, and the only one that passes a value (21)
            ' as the fourth argument.
            Grid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The data columns are named by Supplier_List.Fields constants. IsActive is a CheckBox
            ' column and the two IDs are Number columns; all three are Hidden.
            Grid_Columns.IsActive = New Grids.GridColumn(Supplier_List.Fields.ISACTIVE, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SupplierID = New Grids.GridColumn(Supplier_List.Fields.SUPPLIERID, Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SupplierTypeID = New Grids.GridColumn(Supplier_List.Fields.SUPPLIERTYPEID, Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Only SupplierName and SupplierTypeName are Editable and carry header captions. They
            ' pass 100 and 25 as the eleventh argument, where every hidden column passes Nothing.
            Grid_Columns.SupplierName = New Grids.GridColumn(Supplier_List.Fields.SUPPLIERNAME, Grids.ColumnType.Text, "Supplier", Nothing, PinnedColumnPosition.None, Security.PermissionType.Editable, False, False, False, False, 100, Nothing, Nothing, "Suppliers", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SupplierTypeName = New Grids.GridColumn(Supplier_List.Fields.SUPPLIERTYPENAME, Grids.ColumnType.Text, "Supplier Type", Nothing, PinnedColumnPosition.None, Security.PermissionType.Editable, False, False, False, False, 25, Nothing, Nothing, "Suppliers", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A Button column with a ">>" caption, pinned right with 28 as the fourth argument and
            ' Readable rather than Editable. It is the only column passing True as the seventh
            ' argument, and its name is a literal.
            Grid_Columns.EditSupplierButton = New Grids.GridColumn("GRID_EDITSUPPLIERBUTTON", Grids.ColumnType.Button, ">>", 28, PinnedColumnPosition.Right, Security.PermissionType.Readable, True, False, False, False, Nothing, Nothing, Nothing, "Suppliers", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Must come after the column assignments, because the Grid receives the Grid_Columns
            ' type and only the lines above fill its Shared properties. The third argument is the
            ' same SUPPLIERID constant that names the hidden SupplierID column.
            Grid = New Grids.Grid("Grid", GetType(Grid_Columns), Supplier_List.Fields.SUPPLIERID, Security.PermissionType.Readable, False, False, False, False, True, False, "Suppliers", False, Nothing, Nothing, Nothing, False, False)

            ' The list holds only GridTab, and the second argument repeats that tab's Name,
            ' "Grid".
            Tabs = New Layout.Tabs.TabStrip(New List(Of Layout.Tabs.Tab)({GridTab}), "Grid")
            ' Runs after Tabs exists and after _cfg was stored at the start of the constructor;
            ' this is the class's only use of _cfg.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        ''' <summary>
        ''' Holds only Shared properties, so it acts as one process-wide set of column definitions.
        ''' The code never creates an instance of it, and each Fields constructor overwrites all
        ''' twelve columns.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As Grids.GridColumn
            Public Shared Property IsActive As Grids.GridColumn
            Public Shared Property SupplierID As Grids.GridColumn
            Public Shared Property SupplierTypeID As Grids.GridColumn
            Public Shared Property SupplierName As Grids.GridColumn
            Public Shared Property SupplierTypeName As Grids.GridColumn
            Public Shared Property EditSupplierButton As Grids.GridColumn
        End Structure

        ''' <summary>
        ''' These twelve properties implement IFields. The screen-specific ones from GridTab down do
        ''' not, so code holding only an IFields reference cannot reach them.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel
        Public Property FilterPanelClearButton As Buttons.Button Implements IFields.FilterPanelClearButton
        Public Property FilterPanelFilterButton As Buttons.Button Implements IFields.FilterPanelFilterButton
        Public Property FilterPanelExpandedFilterLabel As Labels.Label Implements IFields.FilterPanelExpandedFilterLabel
        Public Property FilterPanelCollapsedFilterLabel As Labels.Label Implements IFields.FilterPanelCollapsedFilterLabel
        Public Property FilterPanelCollapseButton As Buttons.Button Implements IFields.FilterPanelCollapseButton
        Public Property FilterPanelExpandButton As Buttons.Button Implements IFields.FilterPanelExpandButton
        Public Property Filter_ValidationLabel As Labels.Label Implements IFields.Filter_ValidationLabel
        Public Property AppScreenID As Integer? Implements IFields.AppScreenID
        Public Property Tabs As Layout.Tabs.TabStrip Implements IFields.Tabs

        ''' <summary>
        ''' The single tab placed in Tabs; the tab strip's selection string matches its Name.
        ''' </summary>
        Public Property GridTab As Layout.Tabs.Tab

        Public Property AddSupplierButton As Buttons.Button
        Public Property SupplierTypeIDFilterComboBox As ComboBoxes.ComboBox
        Public Property SupplierTypeIDFilterComboBox_Label As Labels.Label
        Public Property DBSearchTextFilterTextBox As TextBoxes.NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As Labels.Label
        Public Property IsActiveFilterCheckBox As CheckBoxes.CheckBox
        Public Property IsActiveFilterCheckBox_Label As Labels.Label


        ''' <summary>
        ''' Public and settable, but in this class assigned only by the constructor, after all
        ''' twelve Grid_Columns entries exist.
        ''' </summary>
        Public Property Grid As Grids.Grid

    End Class

End Namespace
