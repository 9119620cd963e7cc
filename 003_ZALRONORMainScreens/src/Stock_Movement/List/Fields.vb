Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces

Namespace Stock_Movement.List

  ''' <summary>
  ''' Builds every control, tab and grid column of the stock-history screen in the constructor; it
  ''' holds no movement data itself.
  ''' </summary>
  Public Class Fields

    Implements IFields
    ''' <summary>
    ''' Kept from the constructor argument. In this class it is read once, by
    ''' Tabs.UseCustomKeyHandlers at the end of the constructor, so it must be assigned before that
    ''' call.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The three header labels are set once in the constructor. The title gets a fixed caption, the
    ''' subtitle gets none, and the user label gets a caption built from the current user.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' The filter panel buttons and labels below belong to the IFields contract, so code holding
    ''' only an IFields can reach them. The setters are public, so a caller can replace any of them
    ''' after construction.
    ''' </summary>
    Public Property FilterPanelClearButton As Button Implements IFields.FilterPanelClearButton
    Public Property FilterPanelFilterButton As Button Implements IFields.FilterPanelFilterButton
    Public Property FilterPanelExpandedFilterLabel As Label Implements IFields.FilterPanelExpandedFilterLabel
    Public Property FilterPanelCollapsedFilterLabel As Label Implements IFields.FilterPanelCollapsedFilterLabel
    Public Property FilterPanelCollapseButton As Button Implements IFields.FilterPanelCollapseButton
    Public Property FilterPanelExpandButton As Button Implements IFields.FilterPanelExpandButton
    ''' <summary>
    ''' Starts with an empty caption, so it shows nothing until another caption is set on it.
    ''' </summary>
    Public Property Filter_ValidationLabel As Label Implements IFields.Filter_ValidationLabel

    ''' <summary>
    ''' The order matters here: _cfg is assigned before Tabs.UseCustomKeyHandlers reads it, and all
    ''' Grid_Columns entries are assigned before the Grid is built from GetType(Grid_Columns).
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
      ' Set before anything else in the constructor. Because the property is Integer?, it is no
      ' longer Nothing once the constructor has run.
      AppScreenID = 2277
      _cfg = configuration

      ' The title caption matches the Grid tab caption set further down; both read Stock History.
      HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Stock History"}
      ' No caption is given, so this label is blank until its Caption is assigned after
      ' construction. Only its font and yellow colour are fixed here.
      HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
      ' The caption is read from WFSV.CurrentUser once, at construction, so it will not follow a
      ' later change of user. If CurrentUser is Nothing here, the constructor throws a
      ' NullReferenceException.
      HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
      ' The expanded and collapsed labels share their caption, size and colour. They differ only
      ' in that the collapsed one draws its text vertically.
      FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
      FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
      ' All four filter panel buttons get the same height of 29 pixels, while the filter inputs
      ' below are 23.
      FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
      FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
      ' By the usual Windows Forms convention, the ampersand marks the next letter as the access
      ' key. Filter takes F and Clear takes L, so the two do not clash.
      FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
      FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
      ' With three arguments, Color.FromArgb takes red, green and blue, so 255, 247, 91 gives a
      ' pale yellow. This font call differs from the other labels' by its True flag.
      Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

      ' These three labels get a design permission here. The header labels and the four buttons
      ' keep whatever their types give by default.
      FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Yes
      FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Yes
      Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Yes

      ' Both tabs belong to the security group Stock. The grid and its named columns use the same
      ' code, so one group covers the whole screen.
      GridTab = New Tab With {.Name = "Grid", .Caption = "Stock History"}
      GridTab.ControlPermissions.SecurityGroup = "Stock"
      ' The Report tab is created here, but the report it shows, Report_TabReport, is not built in
      ' this constructor.
      ReportTab = New Tab With {.Name = "Report", .Caption = "Report"}
      ReportTab.ControlPermissions.SecurityGroup = "Stock"
      ' Each filter input follows one pattern: Name equals the property name, IsFilter is True and
      ' the height is 23. A white caption label with a design permission follows it.
      StockLocationIDFilterComboBox = New ComboBox With {.Name = "StockLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
      StockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Yes
      StockLocationIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Stock Location:"}
      StockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Yes
      ' No items are loaded into any of the four combo boxes here, so each starts empty.
      ProductTypeIDFilterComboBox = New ComboBox With {.Name = "ProductTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
      ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Yes
      ProductTypeIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Product Type:"}
      ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Yes
      ProductIDFilterComboBox = New ComboBox With {.Name = "ProductIDFilterComboBox", .IsFilter = True, .Height = 23}
      ProductIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Yes
      ProductIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Product:"}
      ProductIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Yes
      ' The movement type filter corresponds to the MovementTypeID and MovementTypeName grid
      ' columns defined below.
      MovementTypeIDFilterComboBox = New ComboBox With {.Name = "MovementTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
      MovementTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Yes
      MovementTypeIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Movement Type:"}
      MovementTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Yes
      ' Both limits are the first of January, so they read the same whether the string is taken as
      ' day/month or month/day.
      DateFromFilterDatePicker = New DatePicker With {.Name = "DateFromFilterDatePicker", .IsFilter = True, .Height = 23, .FormatString = "dd/MM/yyyy", .MinValue = "01/01/2000", .MaxValue = "01/01/2050"}
      ' Both date pickers share the same format and limits. Nothing in this constructor gives
      ' either of them a starting value.
      DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Yes
      DateFromFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "From Date:"}
      DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Yes
      ' The To picker is set up exactly like the From picker, so nothing here keeps From on or
      ' before To.
      DateToFilterDatePicker = New DatePicker With {.Name = "DateToFilterDatePicker", .IsFilter = True, .Height = 23, .FormatString = "dd/MM/yyyy", .MinValue = "01/01/2000", .MaxValue = "01/01/2050"}
      DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Yes
      DateToFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "To Date:"}
      DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Yes
      ' The range of ±2,000,000,000 stays inside Integer (±2,147,483,647), so both limits fit the
      ' Of Integer type. "d0" shows whole numbers with no padding.
      StockTakeNoFilterTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "StockTakeNoFilterTextBox", .IsFilter = True, .Height = 23, .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000}
      StockTakeNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Yes
      StockTakeNoFilterTextBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Stock Take No:"}
      StockTakeNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Yes
      ' Set up the same as the stock take box above, with the same range and format.
      ProductionListNoFilterTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "ProductionListNoFilterTextBox", .IsFilter = True, .Height = 23, .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000}
      ProductionListNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Yes
      ProductionListNoFilterTextBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Production List No:"}
      ProductionListNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Yes
      ' This filter takes a whole number, while the grid shows the purchase order as text in
      ' PurchaseOrderLineNoText, capped at 21 characters.
      PurchaseOrderNoFilterTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "PurchaseOrderNoFilterTextBox", .IsFilter = True, .Height = 23, .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000}
      PurchaseOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Yes
      PurchaseOrderNoFilterTextBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Purchase Order:"}
      PurchaseOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Yes
      ' This check box matches the IsCurrent grid column, which is the only column of type
      ' CheckBox.
      IsCurrentFilterCheckBox = New CheckBox With {.Name = "IsCurrentFilterCheckBox", .IsFilter = True, .Height = 23}
      IsCurrentFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Yes
      IsCurrentFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Current Stock Movements Only?:"}
      IsCurrentFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Yes

      ' Grid_Columns members are Shared. Every new Fields instance therefore replaces the columns
      ' that any earlier instance assigned.
      Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text)
      ' These columns and the two error columns after them use plain strings as field names rather
      ' than Movement.Fields constants. Each is a Text column with no caption.
      Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text)
      Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text)
      Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text)
      ' Pinned to the left at 21 pixels wide, so the error button stays in view while the grid
      ' scrolls sideways.
      Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Width:=21, PinnedColumnPosition:=Telerik.WinControls.UI.PinnedColumnPosition.Left, Alignment:=ContentAlignment.MiddleLeft)
      ' This is the last of the six COLUMN_ prefixed columns; the data columns start on the next
      ' line.
      Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text)
      ' From here on, each column is named by a Movement.Fields constant, so the grid field name
      ' follows whatever that constant holds.
      Grid_Columns.IsCurrent = New GridColumn(Movement.Fields.ISCURRENT, ColumnType.CheckBox)
      ' The ID and number columns here are Numeric with no caption, permission or security group.
      ' This sets them apart from the named columns from LocationName through ItemQty, which all
      ' carry Read and Stock.
      Grid_Columns.LocationID = New GridColumn(Movement.Fields.LOCATIONID, ColumnType.Numeric)
      ' This column's field is the same one passed to the Grid constructor as its key field.
      Grid_Columns.MovementID = New GridColumn(Movement.Fields.MOVEMENTID, ColumnType.Numeric)
      Grid_Columns.MovementTypeID = New GridColumn(Movement.Fields.MOVEMENTTYPEID, ColumnType.Numeric)
      Grid_Columns.ProductID = New GridColumn(Movement.Fields.PRODUCTID, ColumnType.Numeric)
      Grid_Columns.ProductionListNo = New GridColumn(Movement.Fields.PRODUCTIONLISTNO, ColumnType.Numeric)
      Grid_Columns.ProductTypeID = New GridColumn(Movement.Fields.PRODUCTTYPEID, ColumnType.Numeric)
      Grid_Columns.PurchaseOrderNo = New GridColumn(Movement.Fields.PURCHASEORDERNO, ColumnType.Numeric)
      Grid_Columns.StockLocationID = New GridColumn(Movement.Fields.STOCKLOCATIONID, ColumnType.Numeric)
      Grid_Columns.StocktakeNo = New GridColumn(Movement.Fields.STOCKTAKENO, ColumnType.Numeric)
      ' MaxLength varies by column, from 21 for the purchase order text up to 500 for Notes. Every
      ' named column gets PermissionType.Read.
      Grid_Columns.LocationName = New GridColumn(Movement.Fields.LOCATIONNAME, ColumnType.Text, "Location", Permission:=PermissionType.Read, MaxLength:=50, SecurityGroupCode:="Stock")
      Grid_Columns.StockLocationName = New GridColumn(Movement.Fields.STOCKLOCATIONNAME, ColumnType.Text, "Stock Location", Permission:=PermissionType.Read, MaxLength:=50, SecurityGroupCode:="Stock")
      ' vbNewLine splits the header over two lines, so the column can stay narrow.
      Grid_Columns.MovementTypeName = New GridColumn(Movement.Fields.MOVEMENTTYPENAME, ColumnType.Text, "Movement" & vbNewLine & "Type", Permission:=PermissionType.Read, MaxLength:=35, SecurityGroupCode:="Stock")
      Grid_Columns.ProductTypeName = New GridColumn(Movement.Fields.PRODUCTTYPENAME, ColumnType.Text, "Product Type", Permission:=PermissionType.Read, MaxLength:=25, SecurityGroupCode:="Stock")
      ' The header captions do not always follow the field names: ProductName shows as Name and
      ' ProductCode shows as Supplier Code.
      Grid_Columns.ProductName = New GridColumn(Movement.Fields.PRODUCTNAME, ColumnType.Text, "Name", Permission:=PermissionType.Read, MaxLength:=50, SecurityGroupCode:="Stock")
      Grid_Columns.ProductCode = New GridColumn(Movement.Fields.PRODUCTCODE, ColumnType.Text, "Supplier Code", Permission:=PermissionType.Read, MaxLength:=50, SecurityGroupCode:="Stock")
      Grid_Columns.ProductOptionName = New GridColumn(Movement.Fields.PRODUCTOPTIONNAME, ColumnType.Text, "Product Option", Permission:=PermissionType.Read, MaxLength:=100, SecurityGroupCode:="Stock")
      Grid_Columns.Notes = New GridColumn(Movement.Fields.NOTES, ColumnType.Text, "Notes", Permission:=PermissionType.Read, MaxLength:=500, SecurityGroupCode:="Stock")
      Grid_Columns.PurchaseOrderLineNoText = New GridColumn(Movement.Fields.PURCHASEORDERLINENOTEXT, ColumnType.Text, "Purchase Order", Permission:=PermissionType.Read, MaxLength:=21, SecurityGroupCode:="Stock")
      ' This column is of type Text even though it holds a date and time, and the fourth
      ' positional argument sets its width to 140. HH gives a 24-hour clock, so a quarter past two
      ' in the afternoon shows as 14:15, and MMM shows the month as a short name.
      Grid_Columns.MovementDateTime = New GridColumn(Movement.Fields.MOVEMENTDATETIME, ColumnType.Text, "Stock Movement" & vbNewLine & "Date/Time", 140, Permission:=PermissionType.Read, Alignment:=ContentAlignment.MiddleCenter, SecurityGroupCode:="Stock", Format:="dd MMM yyyy HH:mm", EditFormat:="dd MMM yyyy HH:mm")
      Grid_Columns.AddedByUserDisplayName = New GridColumn(Movement.Fields.ADDEDBYUSERDISPLAYNAME, ColumnType.Text, "Recorded By", Permission:=PermissionType.Read, MaxLength:=30, SecurityGroupCode:="Stock")
      ' Arguments up to "Stock" are positional and must keep this order. The footer sums the
      ' column; for example, rows of 5, -2 and 0.25 give 3.25. The display format groups thousands
      ' and shows up to three decimals, so 12345.6789 displays as 12,345.679 and -2 displays as
      ' -2.
      Grid_Columns.ItemQty = New GridColumn(Movement.Fields.ITEMQTY, ColumnType.Numeric, "Stock" & vbNewLine & "Change", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Stock", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", Alignment:=ContentAlignment.MiddleRight, Format:="#####,###,###,###,##0.###", EditFormat:="g3")
      ' A 5-pixel separator after the last data column.
      Grid_Columns.PostSeparator40330 = New GridColumn("PostSeparator40330", ColumnType.Separator, Width:=5, Permission:=PermissionType.Read)

      ' Grid_Columns is passed as a type, so its Shared members must already be assigned above
      ' this line. Movement.Fields.MOVEMENTID is the same field as the MovementID column.
      Grid = New Grid("Grid", GetType(Grid_Columns), Movement.Fields.MOVEMENTID, SecurityGroupCode:="Stock")
      ' "Grid" is the Name given to GridTab above. Renaming one without the other breaks the
      ' match.
      Tabs = New TabStrip(New List(Of Tab)({GridTab, ReportTab}), "Grid")
      ' This depends on _cfg, which is assigned at the start of the constructor.
      Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

    ''' <summary>
    ''' Nullable, so it can be Nothing before construction finishes; the constructor sets it as its
    ''' first step.
    ''' </summary>
    Public Property AppScreenID As Integer? Implements IFields.AppScreenID
    ''' <summary>
    ''' This is the last object built in the constructor. It lists GridTab and ReportTab in that
    ''' order and selects the tab named Grid.
    ''' </summary>
    Public Property Tabs As TabStrip Implements IFields.Tabs

    ''' <summary>
    ''' GridTab and the members after it are not IFields members. Code that sees only the interface
    ''' cannot reach them and needs the Fields type itself.
    ''' </summary>
    Public Property GridTab As Tab
    Public Property ReportTab As Tab
    ''' <summary>
    ''' This is not assigned in the constructor, so it is Nothing until set elsewhere.
    ''' </summary>
    Public Property Report_TabReport As Reports.StockHistory.Excel.Report

    ''' <summary>
    ''' Each filter control has a matching _Label property. Both are created together in the
    ''' constructor and given the same design permission.
    ''' </summary>
    Public Property StockLocationIDFilterComboBox As ComboBox
    Public Property StockLocationIDFilterComboBox_Label As Label
    Public Property ProductTypeIDFilterComboBox As ComboBox
    Public Property ProductTypeIDFilterComboBox_Label As Label
    Public Property ProductIDFilterComboBox As ComboBox
    Public Property ProductIDFilterComboBox_Label As Label
    Public Property MovementTypeIDFilterComboBox As ComboBox
    Public Property MovementTypeIDFilterComboBox_Label As Label
    Public Property DateFromFilterDatePicker As DatePicker
    Public Property DateFromFilterDatePicker_Label As Label
    Public Property DateToFilterDatePicker As DatePicker
    Public Property DateToFilterDatePicker_Label As Label
    Public Property StockTakeNoFilterTextBox As MaskedNumericTextBox(Of Integer)
    Public Property StockTakeNoFilterTextBox_Label As Label
    Public Property ProductionListNoFilterTextBox As MaskedNumericTextBox(Of Integer)
    Public Property ProductionListNoFilterTextBox_Label As Label
    Public Property PurchaseOrderNoFilterTextBox As MaskedNumericTextBox(Of Integer)
    Public Property PurchaseOrderNoFilterTextBox_Label As Label
    ''' <summary>
    ''' This is the only filter that is a check box; the others are combo boxes, date pickers or
    ''' numeric text boxes.
    ''' </summary>
    Public Property IsCurrentFilterCheckBox As CheckBox
    Public Property IsCurrentFilterCheckBox_Label As Label
    ''' <summary>
    ''' This is not assigned in the constructor, so it stays Nothing until set.
    ''' </summary>
    Public Property LocationIDFilter As Integer?

    ''' <summary>
    ''' Built in the constructor from the Grid_Columns type, with MOVEMENTID as the key field and
    ''' Stock as the security group, after all columns are assigned.
    ''' </summary>
    Public Property Grid As Grid

    ''' <summary>
    ''' Holds only Shared properties, so there is one set of columns for all Fields instances. Each
    ''' new constructor run overwrites them.
    ''' </summary>
    Friend Structure Grid_Columns
      ''' <summary>
      ''' A Shared property added here but not assigned in the constructor stays Nothing when the
      ''' Grid reads this type.
      ''' </summary>
      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn
      ''' <summary>
      ''' IsCurrent is the only CheckBox column, and the nine properties from LocationID through
      ''' StocktakeNo are Numeric.
      ''' </summary>
      Public Shared Property IsCurrent As GridColumn
      Public Shared Property LocationID As GridColumn
      Public Shared Property MovementID As GridColumn
      Public Shared Property MovementTypeID As GridColumn
      Public Shared Property ProductID As GridColumn
      Public Shared Property ProductionListNo As GridColumn
      Public Shared Property ProductTypeID As GridColumn
      Public Shared Property PurchaseOrderNo As GridColumn
      Public Shared Property StockLocationID As GridColumn
      Public Shared Property StocktakeNo As GridColumn
      ''' <summary>
      ''' The named columns start here and run through ItemQty. Each has a caption and the Stock
      ''' group.
      ''' </summary>
      Public Shared Property LocationName As GridColumn
      Public Shared Property StockLocationName As GridColumn
      Public Shared Property MovementTypeName As GridColumn
      Public Shared Property ProductTypeName As GridColumn
      Public Shared Property ProductName As GridColumn
      Public Shared Property ProductCode As GridColumn
      Public Shared Property ProductOptionName As GridColumn
      Public Shared Property Notes As GridColumn
      Public Shared Property PurchaseOrderLineNoText As GridColumn
      Public Shared Property MovementDateTime As GridColumn
      Public Shared Property AddedByUserDisplayName As GridColumn
      ''' <summary>
      ''' This is the only column with a footer summary, which sums its values.
      ''' </summary>
      Public Shared Property ItemQty As GridColumn
      ''' <summary>
      ''' This is a Separator column, not a data column. It is declared last, which matches its
      ''' place after the last data column.
      ''' </summary>
      Public Shared Property PostSeparator40330 As GridColumn
    End Structure

  End Class

End Namespace
