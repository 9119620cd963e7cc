' Builds the controls that the client list screen exposes through IFields, all in one constructor
' pass: header labels, filter-panel labels and buttons, a grid tab and a report tab, four filter
' inputs with captions, the grid's column definitions, the grid, and last the tab strip. Nothing
' here handles events or loads data; objects are only created, captioned, sized and tagged with
' permission settings. Column definitions live in shared properties of the nested Grid_Columns
' structure, and the grid receives that structure's type, so the columns are filled before the
' grid is built. The stored configuration is reused for the tab strip's key handlers.
Imports ZALRONOR.Common.Reports.Client.Excel
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Base.Editor
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace Client.List
    ''' <summary>
    ''' Each public property implements the IFields member of the same name, so callers that hold
    ''' only the interface see exactly the objects created in the constructor.
    ''' </summary>
    Public Class Fields : Implements IFields

        ''' <summary>
        ''' Kept for the whole object lifetime because the tab strip needs it at the end of the
        ''' constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Assigns the configuration first, since the final step, Tabs.UseCustomKeyHandlers, reads
        ''' _cfg; moving that assignment below it would pass Nothing.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

#Region "Fields Initialization"
            ' This font object serves only the title label; every other label calls GetFont
            ' itself, so labels with the same arguments still get separate font instances.
            Dim text_Font As Drawing.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False)
            ' The title caption is fixed here, while the subtitle gets a font and colour but no
            ' caption, leaving its text for other code to set.
            HeaderPanelTitleLabel = New Label() With {.Font = text_Font, .ForeColor = Drawing.Color.White, .Caption = "Clients"}
            HeaderPanelSubTitleLabel = New Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False), .ForeColor = Drawing.Color.Yellow}
            ' The caption is read from WFSV.CurrentUser once, when Fields is created, and joined
            ' with " - ", so a DisplayName of A and a UserRole of B show "A - B"; later changes to
            ' the current user do not update it.
            HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False), .ForeColor = Drawing.Color.White, .TextAlignment = Drawing.ContentAlignment.TopRight}

            'FilterPanel
            FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False), .ForeColor = Drawing.Color.White}
            ' Same caption, size and colour as the expanded label; the only difference is the
            ' vertical text orientation.
            FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False), .ForeColor = Drawing.Color.White, .TextOrientation = Orientation.Vertical}
            ' The collapse and expand buttons use "<<" and ">>" captions; all buttons here share a
            ' height of 29, while the filter inputs below use 23.
            FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
            ' The ampersand in these captions follows the WinForms mnemonic convention, marking F
            ' for the filter button and L for the clear button.
            FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
            ' Starts with an empty caption, so it shows nothing until other code writes text into
            ' it; its colour is given as RGB components.
            Filter_ValidationLabel = New Label() With {.Caption = "", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.0F, True, False), .ForeColor = Drawing.Color.FromArgb(255, 247, 91)}

            ' These three filter-panel labels, like every filter input and filter caption below,
            ' get DesignPermissionType Hidden, whereas the tabs and the add button get a
            ' SecurityGroup instead.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Hidden

            'SubScreen Initialization - TabControl
            GridTab = New Tab() With {.Name = "Grid", .Caption = "Clients"}
            ' Both tabs and the add button share the security group "Clients", the same literal
            ' that appears in the visible grid columns and the grid constructor.
            GridTab.ControlPermissions.SecurityGroup = "Clients"
            ReportTab = New Tab() With {.Name = "Report", .Caption = "Report"}
            ReportTab.ControlPermissions.SecurityGroup = "Clients"

            'Custom Fields in "GridTab" (default - do not delete)

            'Custom Fields in "Grid" (default - do not delete)
            AddClientButton = New Button() With {.Caption = "&Add Client", .Name = "AddClient", .Height = 29}
            ' The add button is the only control here flagged IsDataAction; it also has a Name so
            ' it can be told apart from the other buttons, which have none.
            AddClientButton.IsDataAction = True
            AddClientButton.ControlPermissions.SecurityGroup = "Clients"

            ' Each filter input follows the same pattern: a named control with IsFilter set, a
            ' Hidden design permission, and a separate white caption label with the same Hidden
            ' setting.
            ClientTypeIDFilterComboBox = New ComboBox() With {.Name = "ClientTypeIDFilterComboBox", .Height = 23}
            ClientTypeIDFilterComboBox.IsFilter = True
            ClientTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            ClientTypeIDFilterComboBox_Label = New Label() With {.ForeColor = Drawing.Color.White, .Caption = "Client Type:"}
            ClientTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            AccountManagerUIDFilterComboBox = New ComboBox() With {.Name = "AccountManagerUIDFilterComboBox", .Height = 23}
            AccountManagerUIDFilterComboBox.IsFilter = True
            AccountManagerUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            AccountManagerUIDFilterComboBox_Label = New Label() With {.ForeColor = Drawing.Color.White, .Caption = "Account Manager:"}
            AccountManagerUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            IsActiveFilterCheckBox = New CheckBox() With {.Name = "IsActiveFilterCheckBox", .Height = 23}
            IsActiveFilterCheckBox.IsFilter = True
            IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            IsActiveFilterCheckBox_Label = New Label() With {.ForeColor = Drawing.Color.White, .Caption = "Active Only?:"}
            IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            ' The free-text search uses the non-masked text box type, so typed input is not
            ' constrained by an edit mask.
            DBSearchTextFilterTextBox = New NonMaskedTextBox() With {.Name = "DBSearchTextFilterTextBox", .Height = 23}
            DBSearchTextFilterTextBox.IsFilter = True
            DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            DBSearchTextFilterTextBox_Label = New Label() With {.ForeColor = Drawing.Color.White, .Caption = "Search:"}
            DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden

            ' The first six columns use literal names instead of data-layer constants, are
            ' SystemHidden, and are otherwise left at default or Nothing values.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.SystemHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.SystemHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.SystemHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.SystemHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike its neighbours this column has a fourth argument of 21 and is pinned to the
            ' left, so it stays in view while the other hidden bookkeeping columns do not pin.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, PinnedColumnPosition.Left, PermissionType.SystemHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.SystemHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' From here the column names come from the Client_List.Fields constants, so they match
            ' the field names the data layer uses; the identifier and flag columns stay
            ' SystemHidden with no caption.
            Grid_Columns.AccountManagerUID = New GridColumn(ZALRONOR.Common.DAL.Silos.Client_List.Fields.ACCOUNTMANAGERUID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.SystemHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientID = New GridColumn(ZALRONOR.Common.DAL.Silos.Client_List.Fields.CLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.SystemHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientTypeID = New GridColumn(ZALRONOR.Common.DAL.Silos.Client_List.Fields.CLIENTTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.SystemHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsActive is the only data column typed as a check box, while the identifier columns
            ' above it are numeric.
            Grid_Columns.IsActive = New GridColumn(ZALRONOR.Common.DAL.Silos.Client_List.Fields.ISACTIVE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.SystemHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Visible data columns switch to ViewOnly, carry a caption in the third argument and
            ' the "Clients" group; the eleventh argument differs per column (100, 25, 30, 101,
            ' 100).
            Grid_Columns.ClientName = New GridColumn(ZALRONOR.Common.DAL.Silos.Client_List.Fields.CLIENTNAME, ColumnType.TextBox, "Client", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 100, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientTypeName = New GridColumn(ZALRONOR.Common.DAL.Silos.Client_List.Fields.CLIENTTYPENAME, ColumnType.TextBox, "Client Type", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 25, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AccountManagerUserDisplayName = New GridColumn(ZALRONOR.Common.DAL.Silos.Client_List.Fields.ACCOUNTMANAGERUSERDISPLAYNAME, ColumnType.TextBox, "Account Manager", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 30, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.KeyContactName = New GridColumn(ZALRONOR.Common.DAL.Silos.Client_List.Fields.KEYCONTACTNAME, ColumnType.TextBox, "Key Contact", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 101, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.KeyContactEmail = New GridColumn(ZALRONOR.Common.DAL.Silos.Client_List.Fields.KEYCONTACTEMAIL, ColumnType.TextBox, "Key Contact Email", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 100, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The edit column is a button with a ">>" caption, pinned right with a fourth argument
            ' of 28, Hidden instead of ViewOnly, and the only column whose seventh argument is
            ' True.
            Grid_Columns.EditClientButton = New GridColumn("GRID_EDITCLIENTBUTTON", ColumnType.Button, ">>", 28, PinnedColumnPosition.Right, PermissionType.Hidden, True, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The grid receives the Grid_Columns type rather than column instances, together with
            ' the same client ID field constant that names the ClientID column; all columns above
            ' must already be assigned when this runs.
            Grid = New Grid("Grid", GetType(Grid_Columns), ZALRONOR.Common.DAL.Silos.Client_List.Fields.CLIENTID, PermissionType.Hidden, False, False, False, False, True, False, "Clients", False, Nothing, Nothing, Nothing, False, False)

            'SubScreen Initialization - Tabstrip - required
            Tabs = New TabStrip(New List(Of Tab)(New Tab() {GridTab, ReportTab}), "Grid")
            ' Runs after the tab strip exists and uses the configuration stored at the top of the
            ' constructor; the strip was given "Grid", which matches GridTab's Name.
            Tabs.UseCustomKeyHandlers(_cfg)

#End Region

        End Sub

#Region "Fields"
        ''' <summary>
        ''' The header and filter-panel properties are all set once in the constructor; their
        ''' setters stay public, so replacing one after construction swaps the object callers see
        ''' through IFields.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        Public Property FilterPanelClearButton As Button Implements IFields.FilterPanelClearButton
        Public Property FilterPanelFilterButton As Button Implements IFields.FilterPanelFilterButton
        Public Property FilterPanelExpandedFilterLabel As Label Implements IFields.FilterPanelExpandedFilterLabel
        Public Property FilterPanelCollapsedFilterLabel As Label Implements IFields.FilterPanelCollapsedFilterLabel
        Public Property FilterPanelCollapseButton As Button Implements IFields.FilterPanelCollapseButton
        Public Property FilterPanelExpandButton As Button Implements IFields.FilterPanelExpandButton
        Public Property Filter_ValidationLabel As Label Implements IFields.Filter_ValidationLabel

        ''' <summary>
        ''' Initialised with a fixed value when the object is created, before the constructor body
        ''' runs, and nullable, so a caller may also clear it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 798 Implements IFields.AppScreenID
        'SubScreen Initialization - Tab Control / required
        Public Property Tabs As TabStrip Implements IFields.Tabs
        'SubScreen Initialization - Tab(s) / required
        Public Property GridTab As Tab Implements IFields.GridTab
        ''' <summary>
        ''' ReportTab is created in the constructor, but Report_TabReport is left at Nothing there.
        ''' </summary>
        Public Property ReportTab As Tab Implements IFields.ReportTab
        ''' <summary>
        ''' Typed as the Excel report class from the imported client reports namespace; any value it
        ''' holds is set outside this class.
        ''' </summary>
        Public Property Report_TabReport As ZALRONOR.Common.Reports.Client.Excel.Report Implements IFields.Report_TabReport

        'Custom Fields in "GridTab" (default - do not delete)

        Public Property AddClientButton As Button Implements IFields.AddClientButton
        ''' <summary>
        ''' These filter pairs are the inputs flagged IsFilter in the constructor, each exposed next
        ''' to its caption label so layout code can place them together.
        ''' </summary>
        Public Property ClientTypeIDFilterComboBox As ComboBox Implements IFields.ClientTypeIDFilterComboBox
        Public Property ClientTypeIDFilterComboBox_Label As Label Implements IFields.ClientTypeIDFilterComboBox_Label
        Public Property AccountManagerUIDFilterComboBox As ComboBox Implements IFields.AccountManagerUIDFilterComboBox
        Public Property AccountManagerUIDFilterComboBox_Label As Label Implements IFields.AccountManagerUIDFilterComboBox_Label
        Public Property IsActiveFilterCheckBox As CheckBox Implements IFields.IsActiveFilterCheckBox
        Public Property IsActiveFilterCheckBox_Label As Label Implements IFields.IsActiveFilterCheckBox_Label
        ''' <summary>
        ''' Declared with the non-masked text box type instead of a plain text box, matching the
        ''' object the constructor creates.
        ''' </summary>
        Public Property DBSearchTextFilterTextBox As NonMaskedTextBox Implements IFields.DBSearchTextFilterTextBox
        Public Property DBSearchTextFilterTextBox_Label As Label Implements IFields.DBSearchTextFilterTextBox_Label

        ''' <summary>
        ''' Holds only shared properties, so every Fields instance reads and writes the same column
        ''' objects; constructing a second Fields replaces the columns the first one set.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' The six bookkeeping columns come first, each SystemHidden, ahead of the data
            ''' columns.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' These four identifier and flag columns are hidden from view but still defined, so
            ''' the grid carries their values with each row.
            ''' </summary>
            Public Shared Property AccountManagerUID As GridColumn
            Public Shared Property ClientID As GridColumn
            Public Shared Property ClientTypeID As GridColumn
            Public Shared Property IsActive As GridColumn
            ''' <summary>
            ''' The display columns are the only ones with captions, in the order Client, Client
            ''' Type, Account Manager, Key Contact, Key Contact Email.
            ''' </summary>
            Public Shared Property ClientName As GridColumn
            Public Shared Property ClientTypeName As GridColumn
            Public Shared Property AccountManagerUserDisplayName As GridColumn
            Public Shared Property KeyContactName As GridColumn
            Public Shared Property KeyContactEmail As GridColumn
            ''' <summary>
            ''' The edit button column comes last and is the only button-type column in the
            ''' structure.
            ''' </summary>
            Public Shared Property EditClientButton As GridColumn
        End Structure
        ''' <summary>
        ''' Assigned only after every Grid_Columns property is set, and it is the same grid object
        ''' for the life of this Fields instance unless a caller replaces it.
        ''' </summary>
        Public Property Grid As Grid Implements IFields.Grid

#End Region
    End Class

End Namespace
