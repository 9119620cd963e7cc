' Builds the controls for the VAT rate list screen: header labels, one tab with a grid, save and
' cancel buttons, and the grid's column definitions. The constructor creates everything in a
' single pass. The columns are written into the shared properties of Grid_Columns before that
' structure's type is handed to the Grid constructor. The tab strip is created last and then given
' the stored configuration for its key handling. The rate columns and most controls carry the
' "Admin" security group, while the bookkeeping columns use full control permission.
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Grids

Namespace VATRate.List
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Stored only so the constructor can hand it to the tab strip at the end.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    #Region " Header "

    Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

    #End Region

    ''' <summary>
    ''' Nullable, and set by the auto-property initializer before the constructor body runs, so
    ''' every instance starts with 792 unless a caller overwrites it.
    ''' </summary>
    Property AppScreenID As Integer? = 792

    #Region " Tabs "

    Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip

    #Region " Grid Tab "

    Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Property GridSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Property GridCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Its properties are Shared, so one set of columns exists for the whole program and each new
    ''' Fields instance overwrites the columns built by the previous one.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' The six COLUMN_ entries are captionless text columns built with full control permission
        ''' and no security group, unlike the rate fields below, which use edit permission and
        ''' "Admin".
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property VATRateID As GridColumn
        Public Shared Property DateFrom As GridColumn
        Public Shared Property DateTo As GridColumn
        Public Shared Property VATTypeID As GridColumn
        Public Shared Property VATRate As GridColumn
        Public Shared Property DeleteButton As GridColumn
    End Structure

    Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

    #End Region

    #End Region

    Public Sub New(ByVal configuration As Configuration)

        _cfg = configuration

        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "VAT Rates"}
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The caption is read from the current user once, at construction, so a display name A
        ' with role B gives "A - B". AutoSize is off and alignment is top-right, so the text sits
        ' at the label's right edge.
        HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "Grid", .Caption = "VAT Rates"}

        ' Only the tab and the save button get the "Admin" group; the cancel button has none.
        GridTab.ControlPermissions.SecurityGroup = "Admin"

        GridCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Cancel"}
        GridCancelButton.Height = 29
        GridCancelButton.DefaultTabStop = False

        ' IsDataAction is set on Save alone. Both buttons share a height of 29 and are kept out of
        ' the default tab order through DefaultTabStop.
        GridSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save"}
        GridSaveButton.Height = 29
        GridSaveButton.DefaultTabStop = False
        GridSaveButton.ControlPermissions.SecurityGroup = "Admin"

        #Region " Columns "

        ' Every column must be assigned here, before the Grid is built from the Grid_Columns type
        ' further down.
        Fields.Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.FullControl, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.FullControl, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.FullControl, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.FullControl, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Unlike its neighbours, the error button column gets width 21 and is pinned left,
        ' mirroring the 21-wide delete column pinned right.
        Fields.Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.FullControl, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.FullControl, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Fields.Grid_Columns.VATRateID = New GridColumn(ZALRONOR.Common.DAL.Silos.VATRate.Fields.VATRATEID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.FullControl, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The date bounds "01/01/2000" and "01/01/2050" sit in the same slots where the rate
        ' column passes 0 and 100000000000.0. Both format slots use day-first "dd/MM/yyyy".
        Fields.Grid_Columns.DateFrom = New GridColumn(ZALRONOR.Common.DAL.Silos.VATRate.Fields.DATEFROM, ColumnType.Date, "Date From", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Edit, False, False, False, True, Nothing, "01/01/2000", "01/01/2050", "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd/MM/yyyy", "dd/MM/yyyy", Nothing)
        ' Differs from DateFrom only in its field, its caption and the fourth boolean, which is
        ' False here and True there.
        Fields.Grid_Columns.DateTo = New GridColumn(ZALRONOR.Common.DAL.Silos.VATRate.Fields.DATETO, ColumnType.Date, "Date To", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, "01/01/2000", "01/01/2050", "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd/MM/yyyy", "dd/MM/yyyy", Nothing)
        ' The only combo box column, and the only one with the third boolean set. It also fills
        ' two extra slots with the VATType ID and name field constants.
        Fields.Grid_Columns.VATTypeID = New GridColumn(ZALRONOR.Common.DAL.Silos.VATRate.Fields.VATTYPEID, ColumnType.ComboBox, "VAT Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Edit, False, False, True, True, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, ZALRONOR.Common.DAL.Silos.VATType.Fields.VATTYPEID, ZALRONOR.Common.DAL.Silos.VATType.Fields.VATTYPENAME, Nothing, Nothing, Nothing, Nothing)
        ' Read as a .NET numeric format, "p2" shows a stored 0.2 as 20.00 %, because the percent
        ' specifier multiplies by 100 and keeps two decimals.
        Fields.Grid_Columns.VATRate = New GridColumn(ZALRONOR.Common.DAL.Silos.VATRate.Fields.VATRATE, ColumnType.Numeric, "VAT Rate", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Edit, False, False, False, True, Nothing, 0, 100000000000.0, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
        ' No DAL field backs this column, only the literal key "GRID_DELETEBUTTON". It is also the
        ' only column with the second boolean set.
        Fields.Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 21, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        #End Region

        ' Must follow the column assignments because it receives the Grid_Columns type rather than
        ' the column objects. The VATRATEID constant passed here is the same one behind the
        ' VATRateID column.
        Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Fields.Grid_Columns), ZALRONOR.Common.DAL.Silos.VATRate.Fields.VATRATEID, RalnoRo.WinForms.Security.PermissionType.Edit, False, False, False, False, False, False, "Admin", True, Nothing, Nothing, Nothing, False, False)

        ' The "Grid" argument matches the Name given to GridTab, the strip's only tab.
        Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of Tab) From {GridTab}, "Grid")

        ' Needs Tabs to exist, so it has to stay after the strip is created.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

End Class
End Namespace
