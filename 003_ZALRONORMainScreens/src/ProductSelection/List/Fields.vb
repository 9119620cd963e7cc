' Builds every control for a product kit list screen and exposes each one through an IFields
' property. Only the constructor does any work. It creates the header labels, then the filter
' panel buttons and labels, the validation label, the tabs, the add button and the filter inputs,
' and gives each one its font, colour, caption and permission settings. It then fills the shared
' Grid_Columns slots and creates the Grid, which is given only the structure's type and the
' product ID field as its key. The TabStrip holding both tabs comes last, and it is the only place
' the stored configuration is used.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports Telerik.WinControls.UI

Namespace ProductSelection.List
    ''' <summary>
    ''' Builds and holds one set of screen controls. No event handlers are attached here, so any
    ''' behaviour comes from whatever consumes these IFields properties.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Set once in the constructor. Its only use in this class is as the argument to
        ''' Tabs.UseCustomKeyHandlers at the end of construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The title gets a fixed caption in 14pt white. The subtitle gets a font and colour but no
        ''' caption, and the user info label is filled from the current user.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Filter and Clear buttons share the 29-pixel height used by every button built here.
        ''' </summary>
        Public Property FilterPanelClearButton As Buttons.Button Implements IFields.FilterPanelClearButton
        Public Property FilterPanelFilterButton As Buttons.Button Implements IFields.FilterPanelFilterButton
        ''' <summary>
        ''' The expanded and collapsed filter labels both read "Filters". The collapsed one differs
        ''' only in its vertical text orientation, so it fits a narrowed panel.
        ''' </summary>
        Public Property FilterPanelExpandedFilterLabel As Labels.Label Implements IFields.FilterPanelExpandedFilterLabel
        Public Property FilterPanelCollapsedFilterLabel As Labels.Label Implements IFields.FilterPanelCollapsedFilterLabel

        ''' <summary>
        ''' The collapse and expand buttons carry the captions "&lt;&lt;" and "&gt;&gt;".
        ''' </summary>
        Public Property FilterPanelCollapseButton As Buttons.Button Implements IFields.FilterPanelCollapseButton
        Public Property FilterPanelExpandButton As Buttons.Button Implements IFields.FilterPanelExpandButton

        ''' <summary>
        ''' Starts with an empty caption and is drawn bold at 8pt in RGB(255, 247, 91). It has a
        ''' View design permission like the other filter labels.
        ''' </summary>
        Public Property Filter_ValidationLabel As Labels.Label Implements IFields.Filter_ValidationLabel

        ''' <summary>
        ''' Nullable, but every instance starts with 2267. Nothing in this class changes it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 2267 Implements IFields.AppScreenID

        Public Property Tabs As TabStrip Implements IFields.Tabs

        Public Property GridTab As Tab Implements IFields.GridTab
        Public Property ReportTab As Tab Implements IFields.ReportTab

        ''' <summary>
        ''' The constructor never assigns this, so it stays Nothing until something outside this
        ''' class sets it.
        ''' </summary>
        Public Property Report_TabReport As ZALRONOR.Common.Reports.ProductSelection.Excel.Report Implements IFields.Report_TabReport

        Public Property AddProductSelectionButton As Buttons.Button Implements IFields.AddProductSelectionButton

        Public Property DBSearchTextFilterTextBox As TextBoxes.NonMaskedTextBox Implements IFields.DBSearchTextFilterTextBox

        Public Property DBSearchTextFilterTextBox_Label As Labels.Label Implements IFields.DBSearchTextFilterTextBox_Label

        Public Property IsActiveFilterCheckBox As CheckBoxes.CheckBox Implements IFields.IsActiveFilterCheckBox

        Public Property IsActiveFilterCheckBox_Label As Labels.Label Implements IFields.IsActiveFilterCheckBox_Label

        ''' <summary>
        ''' A plain flag that defaults to False, since the constructor leaves it untouched.
        ''' </summary>
        Public Property IsProductSelectionFilter As Boolean Implements IFields.IsProductSelectionFilter

        Public Property Grid As Grid Implements IFields.Grid
        ''' <summary>
        ''' All members are Shared, so each new Fields instance replaces the same column objects.
        ''' Every instance therefore sees the columns from the most recent construction. The Grid is
        ''' handed this structure's type, not the column values.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property IsProductSelection As GridColumn
            Public Shared Property ProductID As GridColumn
            Public Shared Property ProductNo As GridColumn
            Public Shared Property ProductName As GridColumn

            Public Shared Property IsActive As GridColumn

            Public Shared Property EditProductSelectionButton As GridColumn
        End Structure

        ''' <summary>
        ''' Sets the configuration first, then builds the controls in a fixed order. The columns are
        ''' assigned before the Grid is created, and the TabStrip is created only after both tabs
        ''' exist.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            'titles
            HeaderPanelTitleLabel = New Labels.Label() With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Product Kits"
            }
            ' Given 12pt yellow text but no caption, so it shows nothing until a caption is
            ' assigned elsewhere.
            HeaderPanelSubTitleLabel = New Labels.Label() With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
                }
            ' The caption is computed once here as display name, a spaced hyphen, then role, for
            ' example "name - role". Later changes to the current user do not update it. AutoSize
            ' is off, so the text sits top-right inside whatever size the layout gives the label.
            HeaderPanelUserInfoLabel = New Labels.Label() With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                    .Font = StyleHelper.GetFont(8.25F, False, False),
                    .ForeColor = Color.White,
                    .TextAlignment = ContentAlignment.TopRight
                    }

            'Buttons
            FilterPanelExpandedFilterLabel = New Labels.Label() With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White
                }
            ' Same caption and font as the expanded label; only the orientation differs.
            FilterPanelCollapsedFilterLabel = New Labels.Label() With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
                }
            ' The collapse and expand buttons use the same 29-pixel height as the Filter and Clear
            ' buttons.
            FilterPanelCollapseButton = New Buttons.Button() With {
            .Caption = "<<",
                .Height = 29
                }
            FilterPanelExpandButton = New Buttons.Button() With {
                .Caption = ">>",
                .Height = 29
                }
            FilterPanelFilterButton = New Buttons.Button() With {
                .Caption = "&Filter",
                .Height = 29
                }
            FilterPanelClearButton = New Buttons.Button() With {
                .Caption = "C&lear",
                .Height = 29
                }

            'validation label
            Filter_ValidationLabel = New Labels.Label() With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True),
                .ForeColor = Color.FromArgb(255, 247, 91)
                }

            'design permission types
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View

            'tabs
            GridTab = New Tab() With {
                .Name = "Grid",
                .Caption = "Product Kits"
            }
            ' Both tabs, the add button, the editable columns and the Grid all name the "Products"
            ' security group. This tab's Name "Grid" is also the string passed to the TabStrip
            ' constructor.
            GridTab.ControlPermissions.SecurityGroup = "Products"

            ReportTab = New Tab() With {
                .Name = "Report",
                .Caption = "Report"
                }
            ' The report tab shares the "Products" security group with the grid tab.
            ReportTab.ControlPermissions.SecurityGroup = "Products"

            'Add product selection button
            AddProductSelectionButton = New Buttons.Button() With {
                .Caption = "&Add Product Kit",
                .Name = "AddProductSelection",
                .Height = 29,
                .IsDataAction = True
                }
            ' The add button joins the same "Products" group and is the only control here marked
            ' with IsDataAction.
            AddProductSelectionButton.ControlPermissions.SecurityGroup = "Products"

            'textboxes
            DBSearchTextFilterTextBox = New TextBoxes.NonMaskedTextBox() With {
                .Name = "DBSearchTextFilterTextBox",
                .IsFilter = True,
                .Height = 23
                }
            ' Both filter inputs set IsFilter to True, and they and their labels get a View design
            ' permission, matching the filter panel labels.
            DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View
            DBSearchTextFilterTextBox_Label = New Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Search:"
                }
            DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View

            ' The active-only check box follows the same filter pattern as the search text box, at
            ' the same 23-pixel height.
            IsActiveFilterCheckBox = New CheckBoxes.CheckBox() With {
                .Name = "IsActiveFilterCheckBox",
                .IsFilter = True,
                .Height = 23
                }
            IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View
            IsActiveFilterCheckBox_Label = New Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Active Only?:"
                }
            IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View

            'Grid columns
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing,
                PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The six COLUMN_ columns are all Hidden text columns with no header text.
            ' COLUMN_ERRORBUTTON alone differs: it is pinned left and passes 21 where the others
            ' pass Nothing.
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing,
                PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing,
                PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing,
                PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21,
                PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hidden,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing,
                PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            'Grid columns
            Grid_Columns.IsProductSelection = New GridColumn(Product_List.Fields.ISPRODUCTSELECTION, ColumnType.CheckBox, Nothing, Nothing,
                PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' A Hidden numeric column. Its field name, Product_List.Fields.PRODUCTID, is also the
            ' key field given to the Grid constructor.
            Grid_Columns.ProductID = New GridColumn(Product_List.Fields.PRODUCTID, ColumnType.NumericTextBox, Nothing, Nothing,
                PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The vbCrLf in the header splits it over two lines, "Product" and "No". The "d0"
            ' standard .NET format shows the number as a whole integer with no forced leading
            ' zeros. Values are right-aligned in a column 60 wide.
            Grid_Columns.ProductNo = New GridColumn(Product_List.Fields.PRODUCTNO, ColumnType.NumericTextBox, "Product" & vbCrLf & "No", 60,
                PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.EditAllow,
                False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)

            ' The only visible text column and the only one to pass 50 in its eleventh argument.
            ' Its header "Product Kit" echoes the screen title.
            Grid_Columns.ProductName = New GridColumn(Product_List.Fields.PRODUCTNAME, ColumnType.TextBox, "Product Kit", Nothing,
                PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.EditAllow,
                False, False, False, False, 50, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' A check box column headed "Active?", 60 wide and centred. Like ProductNo and
            ' ProductName, it uses EditAllow and the "Products" group.
            Grid_Columns.IsActive = New GridColumn(Product_List.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60,
                PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.EditAllow,
                False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' A button column captioned ">>" and pinned right. It has View permission and is the
            ' only column that passes True as the first of its four Boolean arguments.
            Grid_Columns.EditProductSelectionButton = New GridColumn("GRID_EDITPRODUCTSELECTIONBUTTON", ColumnType.Button, ">>", 28,
                PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.View,
                True, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            'Grid
            Grid = New Grid("Grid", GetType(Fields.Grid_Columns), Product_List.Fields.PRODUCTID, RalnoRo.WinForms.Security.PermissionType.View,
                False, False, False, False, True, False, "Products", False, Nothing, Nothing, Nothing, False, False)

            ' The list order puts GridTab before ReportTab. The "Grid" argument matches GridTab's
            ' Name rather than its "Product Kits" caption.
            Tabs = New TabStrip(New List(Of Tab)(New Tab() {GridTab, ReportTab}), "Grid")
            ' Runs last, after both tabs exist inside the strip, and is the only place the stored
            ' configuration is used.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub
    End Class


End Namespace
