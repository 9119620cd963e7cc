' Builds the controls and grid definition for a screen that picks a purchase order line: header
' labels, Clear and Cancel buttons, a search box with its label, and a grid whose columns come
' from the PurchaseOrderLine_Search field names. The constructor creates everything in one pass.
' The column definitions live as shared properties on the nested Grid_Columns structure, and the
' Grid is built last and handed that structure's type rather than an instance. Plain properties
' hold the chosen line's ID and text, plus the purchase order and supplier filters.
Option Strict On
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers

Namespace PurchaseOrderLine
Namespace Selector
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Screen Fields"

    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property MainClearButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' The constructor never sets HasFiltersChanged, so it starts False.
    ''' </summary>
    Public Property HasFiltersChanged As Boolean
    Public Property SearchTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property SearchTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' PurchaseOrderLineID and PurchaseOrderLineNoText carry the chosen line; both start as
    ''' Nothing, so HasValue on the ID tells whether a line has been picked.
    ''' </summary>
    Public Property PurchaseOrderLineID As Integer?
    Public Property PurchaseOrderLineNoText As String
    ''' <summary>
    ''' The constructor does not assign these filters, so both start as Nothing.
    ''' </summary>
    Public Property Main_PurchaseOrderIDFilter As Integer?
    Public Property Main_SupplierIDFilter As Integer?

    '----------------
    Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid
#Region "Grid_Columns"
    ''' <summary>
    ''' The column definitions are Shared, so they belong to the type and not to any Fields object;
    ''' each new Fields overwrites them, and every instance sees the columns built by the most
    ''' recent constructor.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' A Visual Basic Structure must declare at least one instance field or event, and every
        ''' other member here is Shared, so this byte exists only to meet that rule.
        ''' </summary>
        Private ReadOnly _instanceMember As Byte

        Public Shared Property PurchaseOrderID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PurchaseOrderLineID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property SupplierID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property OrderDateTime As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PurchaseOrderLineNoText As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property OrderLineSummary As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property SelectButton As RalnoRo.WinForms.Controls.Grids.GridColumn

    End Structure
#End Region
    Public Property Grid_Label As RalnoRo.WinForms.Controls.Labels.Label


#End Region

    ''' <summary>
    ''' Controls come first, then the shared column definitions, then the Grid. The Grid must come
    ''' after the columns because it receives GetType(Fields.Grid_Columns), and the columns are
    ''' reachable only through that type's shared properties.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        Me.PurchaseOrderLineID = Nothing
        Me.PurchaseOrderLineNoText = Nothing
        ' The title is 14-point white text; the subtitle is 12-point yellow with no caption, so it
        ' stays empty until something sets it.
        Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Select Purchase Order Line"}
        Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False), .ForeColor = System.Drawing.Color.Yellow}
        ' The ampersands make C the access-key letter in Cancel and L in Clear, which keeps the
        ' two keys distinct; DefaultTabStop is turned off on both buttons.
        Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Cancel"}
        Me.MainCancelButton.DefaultTabStop = False
        Me.MainClearButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "C&lear"}
        Me.MainClearButton.DefaultTabStop = False
        Me.SearchTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Search:"}
        ' The search label and box both get FullAccess design permission, and the box is tied to
        ' the Universal Full Access security group, the same group named on the visible columns
        ' and on the Grid.
        Me.SearchTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
        Me.SearchTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox()
        Me.SearchTextBox.Name = "SearchTextBox"
        Me.SearchTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        Me.SearchTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess

        '----------------
        Fields.Grid_Columns.PurchaseOrderID = New RalnoRo.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_Search.Fields.PURCHASEORDERID, RalnoRo.WinForms.Controls.Grids.ColumnType.Hidden, Nothing, Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
            RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Like the PurchaseOrderID column, the PurchaseOrderLineID and SupplierID columns are
        ' Hidden with NoAccess and have no caption or width, so they hold key values in each row
        ' without being shown.
        Fields.Grid_Columns.PurchaseOrderLineID = New RalnoRo.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_Search.Fields.PURCHASEORDERLINEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Hidden, Nothing, Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
            RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.SupplierID = New RalnoRo.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_Search.Fields.SUPPLIERID, RalnoRo.WinForms.Controls.Grids.ColumnType.Hidden, Nothing, Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
            RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' OrderDateTime is the only data column with a fixed width, 140, and it is centred; its
        ' format string shows the day, the abbreviated month, a four-digit year and 24-hour time.
        Fields.Grid_Columns.OrderDateTime = New RalnoRo.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_Search.Fields.ORDERDATETIME, RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, "Order Date", 140,
            Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewAccess, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access",
            RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", Nothing, Nothing)
        ' The line number and summary columns leave the width as Nothing and get ViewAccess, while
        ' the Select button column gets FullAccess.
        Fields.Grid_Columns.PurchaseOrderLineNoText = New RalnoRo.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_Search.Fields.PURCHASEORDERLINENOTEXT, RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, "Order Line No", Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewAccess, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access",
            RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.OrderLineSummary = New RalnoRo.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_Search.Fields.ORDERLINESUMMARY, RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, "Order Line Summary", Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewAccess, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access",
            RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The Select button is not a data field, so its name is a literal and not a
        ' PurchaseOrderLine_Search field. It is 54 wide, pinned to the right, and the only column
        ' that passes True in the first flag after its permission.
        Fields.Grid_Columns.SelectButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_SELECTBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "Select", 54,
            Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.FullAccess, True, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access",
            RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The Grid is named "Grid", takes its columns from the Grid_Columns type, and is keyed on
        ' PURCHASEORDERLINEID, which matches the hidden PurchaseOrderLineID column.
        Me.Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Fields.Grid_Columns), PurchaseOrderLine_Search.Fields.PURCHASEORDERLINEID,
            RalnoRo.WinForms.Security.PermissionType.FullAccess, False, False, False, False, False, False, "Universal Full Access", False, Nothing, Nothing, Nothing, False, False)

    End Sub

End Class
End Namespace
End Namespace
