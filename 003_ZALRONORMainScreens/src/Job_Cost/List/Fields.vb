' Builds the controls and grid column definitions for a job cost list screen and exposes them
' through IFields, so code that only knows the interface can lay them out and read them. The
' constructor does all the work in one pass: header labels, filter panel labels and buttons,
' permission settings, two tabs, three filter combo boxes, then the shared Grid_Columns values,
' then the Grid and the TabStrip. The Grid is given the Grid_Columns type rather than the column
' objects, so whatever reads columns from that type sees the values the shared properties hold at
' that moment. The stored configuration is used only at the end, when it is passed to the tab
' strip.
#Region " Namespaces "

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI
Imports ZALRONOR.Common.DAL.Silos.Job_Cost
Imports ZALRONOR.Common.Reports.Job_Cost.PDF
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers

#End Region

Namespace Job_Cost.List
    ''' <summary>
    ''' After the constructor runs, every property that implements an IFields member holds an
    ''' object; only Report_TabReport, which is outside the interface, is left for a caller to
    ''' assign.
    ''' </summary>
    Public Class Fields
        Implements IFields

#Region " Member Fields "

        ''' <summary>
        ''' Held only so the constructor can hand it to the tab strip's key handler setup as its
        ''' last step.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region " Form Controls "

#Region "Header Panel"
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region "Filter Panel"
        Public Property FilterPanelClearButton As Button Implements IFields.FilterPanelClearButton
        Public Property FilterPanelFilterButton As Button Implements IFields.FilterPanelFilterButton

        Public Property FilterPanelExpandedFilterLabel As Label Implements IFields.FilterPanelExpandedFilterLabel
        Public Property FilterPanelCollapsedFilterLabel As Label Implements IFields.FilterPanelCollapsedFilterLabel
        Public Property FilterPanelCollapseButton As Button Implements IFields.FilterPanelCollapseButton
        Public Property FilterPanelExpandButton As Button Implements IFields.FilterPanelExpandButton

        Public Property Filter_ValidationLabel As Label Implements IFields.Filter_ValidationLabel
#End Region

        ''' <summary>
        ''' Nullable, with a fixed default set when the instance is created; the public setter lets
        ''' a caller replace the value or clear it to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 2372 Implements IFields.AppScreenID

#End Region


#Region "TabStrip"
        Public Property Tabs As TabStrip Implements IFields.Tabs
#End Region


#Region "TabStrip Pages"

#Region "Grid"
        Public Property GridTab As Tab Implements IFields.GridTab
#End Region

#Region "Report"
        Public Property ReportTab As Tab Implements IFields.ReportTab
        ''' <summary>
        ''' Not part of IFields and never assigned here, so it stays Nothing until something outside
        ''' this class sets it.
        ''' </summary>
        Public Property Report_TabReport As Report
#End Region

#End Region

#Region "Screen Specific"

        Public Property ClientIDFilterComboBox As ComboBox Implements IFields.ClientIDFilterComboBox
        Public Property ClientIDFilterComboBox_Label As Label Implements IFields.ClientIDFilterComboBox_Label

        Public Property JobIDFilterComboBox As ComboBox Implements IFields.JobIDFilterComboBox
        Public Property JobIDFilterComboBox_Label As Label Implements IFields.JobIDFilterComboBox_Label

        Public Property CostTypeIDFilterComboBox As ComboBox Implements IFields.CostTypeIDFilterComboBox
        Public Property CostTypeIDFilterComboBox_Label As Label Implements IFields.CostTypeIDFilterComboBox_Label

        ''' <summary>
        ''' Assigned only after every Grid_Columns property has been filled. It receives the JOBID
        ''' field name as its third argument, the same name the hidden JobID column uses.
        ''' </summary>
        Public Property Grid As Grid Implements IFields.Grid

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Creates every control in a fixed order. The column definitions come before the Grid, and
        ''' both tabs come before the TabStrip that takes them. Nothing is loaded from data here;
        ''' the filter combos start empty and the validation label starts blank.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            '   setup header
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Job Costs"
            }
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }
            ' The caption is built once, as display name, a spaced dash, then role, for example
            ' "Name - Role". It does not change if the current user's values change after
            ' construction. AutoSize is off, so TopRight alignment places the text inside whatever
            ' bounds the layout gives the label.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            '   setup filter panel
            FilterPanelExpandedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White
            }
            ' Same caption, font and colour as the expanded label. The only difference is the
            ' vertical text orientation.
            FilterPanelCollapsedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }
            ' All four filter panel buttons share a height of 29, so the collapse and expand
            ' buttons line up with Filter and Clear.
            FilterPanelCollapseButton = New Button With {
                .Caption = "<<",
                .Height = 29
            }
            FilterPanelExpandButton = New Button With {
                .Caption = ">>",
                .Height = 29
            }
            ' In the WinForms mnemonic convention, the ampersand marks F here and l in "C&lear" as
            ' access keys, and it is not shown in the caption.
            FilterPanelFilterButton = New Button With {
                .Caption = "&Filter",
                .Height = 29
            }
            FilterPanelClearButton = New Button With {
                .Caption = "C&lear",
                .Height = 29
            }
            ' Starts with an empty caption. FromArgb with three arguments reads red 255, green
            ' 247, blue 91, a pale yellow, with a bold 8 point font so messages stand out from the
            ' white labels.
            Filter_ValidationLabel = New Label With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True, False),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

            '   setup permissions
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
            ' The filter titles, the validation label, each filter combo and each of their labels
            ' get DesignPermissionType None. The header labels and the filter panel buttons are
            ' not touched, so they keep the control's own default.
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None

            '   tabs
            GridTab = New Tab With {
                .Name = "Grid",
                .Caption = "Job Costs"
            }
            ' Both tabs use the "Job Costs" security group, the same string the Grid and each
            ' visible column pass as their group argument. Renaming it in one place without the
            ' others would split them.
            GridTab.ControlPermissions.SecurityGroup = "Job Costs"
            ReportTab = New Tab With {
                .Name = "Report",
                .Caption = "Report"
            }
            ReportTab.ControlPermissions.SecurityGroup = "Job Costs"

            '   setup filter combos
            ClientIDFilterComboBox = New ComboBox With {
                .Name = "ClientIDFilterComboBox",
                .IsRequired = True,
                .IsFilter = True,
                .Height = 23
            }
            ' ClientID and JobID combos are marked IsRequired and their captions carry "*".
            ' CostTypeID sets neither. The asterisk is plain caption text, so it must be kept in
            ' step with IsRequired by hand.
            ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
            ClientIDFilterComboBox_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "Client: *"
            }
            ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            JobIDFilterComboBox = New ComboBox With {
                .Name = "JobIDFilterComboBox",
                .IsRequired = True,
                .IsFilter = True,
                .Height = 23
            }
            JobIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
            JobIDFilterComboBox_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "Job: *"
            }
            JobIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            ' Optional filter: IsRequired is not set here, and the label has no asterisk.
            CostTypeIDFilterComboBox = New ComboBox With {
                .Name = "CostTypeIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            CostTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
            CostTypeIDFilterComboBox_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "Cost Type:"
            }
            CostTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            '   grid
            '   hidden default columns
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                         ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The six housekeeping columns are all String typed, use PermissionType.Hidden and
            ' have no caption. They differ only in name, and the error button column also differs
            ' in width and pin position.
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only hidden column with a fixed width (21) and pinned to the left. Every other
            ' column uses PinnedColumnPosition.None.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden,
                                                             False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                             ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            '   visible table columns
            Grid_Columns.ClientID = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_Cost.Fields.CLIENTID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                   False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' ClientID, CostTypeID and JobID are Decimal typed but hidden and captionless. They
            ' carry the identifiers behind the rows, while the named columns below are the ones
            ' given captions and PermissionType.Mutable.
            Grid_Columns.CostTypeID = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_Cost.Fields.COSTTYPEID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                     False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                     ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.JobID = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_Cost.Fields.JOBID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Text columns take their header caption from the third argument. The eleventh
            ' argument varies by column (25 here, 50 for Product, 100 for Product Option) and is
            ' Nothing for the numeric columns.
            Grid_Columns.CostTypeName = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_Cost.Fields.COSTTYPENAME, ColumnType.String, "Cost Type", Nothing, PinnedColumnPosition.None, PermissionType.Mutable,
                                                       False, False, False, False, 25, Nothing, Nothing, "Job Costs", ColumnSummaryType.None, Nothing, False, Nothing,
                                                       ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductTypeName = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_Cost.Fields.PRODUCTTYPENAME, ColumnType.String, "Product Type", Nothing, PinnedColumnPosition.None, PermissionType.Mutable,
                                                          False, False, False, False, 25, Nothing, Nothing, "Job Costs", ColumnSummaryType.None, Nothing, False, Nothing,
                                                          ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductName = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_Cost.Fields.PRODUCTNAME, ColumnType.String, "Product", Nothing, PinnedColumnPosition.None, PermissionType.Mutable,
                                                      False, False, False, False, 50, Nothing, Nothing, "Job Costs", ColumnSummaryType.None, Nothing, False, Nothing,
                                                      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductOptionName = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_Cost.Fields.PRODUCTOPTIONNAME, ColumnType.String, "Product Option", Nothing, PinnedColumnPosition.None, PermissionType.Mutable,
                                                            False, False, False, False, 100, Nothing, Nothing, "Job Costs", ColumnSummaryType.None, Nothing, False, Nothing,
                                                            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The vbCrLf splits the header over two lines, "Total" above "Qty". Both format
            ' arguments are "n0", so a value of 1234.5 shows as "1,235" under an en-US culture:
            ' rounded to a whole number with group separators.
            Grid_Columns.ItemQty = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_Cost.Fields.ITEMQTY, ColumnType.Decimal, "Total" & vbCrLf & "Qty", 60, PinnedColumnPosition.None, PermissionType.Mutable,
                                                  False, False, False, False, Nothing, Nothing, Nothing, "Job Costs", ColumnSummaryType.None, Nothing, False, Nothing,
                                                  ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Grid_Columns.TeamRoleName = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_Cost.Fields.TEAMROLENAME, ColumnType.String, "Labour Role", Nothing, PinnedColumnPosition.None, PermissionType.Mutable,
                                                       False, False, False, False, 25, Nothing, Nothing, "Job Costs", ColumnSummaryType.None, Nothing, False, Nothing,
                                                       ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two formats are different. The custom pattern shows 1234.5 as "1,234.5" and 7.25
            ' as "7.25", keeping up to three decimals with group separators. "g3" keeps three
            ' significant digits, so 7.25 stays "7.25", but 1234.5 becomes "1.23E+03" because its
            ' exponent reaches the precision.
            Grid_Columns.TimesheetHours = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_Cost.Fields.TIMESHEETHOURS, ColumnType.Decimal, "Total" & vbCrLf & "Hours", 90, PinnedColumnPosition.None, PermissionType.Mutable,
                                                         False, False, False, False, Nothing, Nothing, Nothing, "Job Costs", ColumnSummaryType.None, Nothing, False, Nothing,
                                                         ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' The only column with a summary: ColumnSummaryType.Sum, formatted "c2". Two rows of
            ' 10.5 and 4.25 sum to 14.75, shown as "$14.75" under en-US; the currency symbol
            ' follows the current culture.
            Grid_Columns.TotalCost = New GridColumn(ZALRONOR.Common.DAL.Silos.Job_Cost.Fields.TOTALCOST, ColumnType.Decimal, "Cost", 90, PinnedColumnPosition.None, PermissionType.Mutable,
                                                    False, False, False, False, Nothing, Nothing, Nothing, "Job Costs", ColumnSummaryType.Sum, "c2", False, Nothing,
                                                    ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

            '   initialize grid
            Grid = New Grid("Grid", GetType(Grid_Columns), ZALRONOR.Common.DAL.Silos.Job_Cost.Fields.JOBID, PermissionType.None,
                            False, False, False, False, False, False, "Job Costs", False, Nothing, Nothing, Nothing, False, False)

            '   setup tabs
            Tabs = New TabStrip(New List(Of Tab)({GridTab, ReportTab}), "Grid")

            ' The TabStrip is built just above from GridTab then ReportTab, with "Grid" as its
            ' second argument, matching GridTab.Name. Key handlers are wired only after the strip
            ' exists, and they use the configuration passed to the constructor.
            Tabs.UseCustomKeyHandlers(_cfg)  'wire up custom key handlers

        End Sub

#End Region

        ''' <summary>
        ''' Holds no instance data, only Shared properties, so there is a single set of column
        ''' objects for the whole process. Each new Fields instance replaces every one of them with
        ''' fresh GridColumn objects, and the Grid is given this type to find them.
        ''' </summary>
        Friend Structure Grid_Columns

            ''' <summary>
            ''' These six are filled first in the constructor. They match, in order, the hidden
            ''' default columns created there.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' The eleven data columns below are filled in the constructor from the Job_Cost field
            ''' names in the DAL, so a renamed DAL field changes the column name here too.
            ''' </summary>
            Public Shared Property ClientID As GridColumn
            Public Shared Property CostTypeID As GridColumn
            Public Shared Property JobID As GridColumn
            Public Shared Property CostTypeName As GridColumn
            Public Shared Property ProductTypeName As GridColumn
            Public Shared Property ProductName As GridColumn
            Public Shared Property ProductOptionName As GridColumn
            Public Shared Property ItemQty As GridColumn
            Public Shared Property TeamRoleName As GridColumn
            Public Shared Property TimesheetHours As GridColumn
            Public Shared Property TotalCost As GridColumn

        End Structure

    End Class
End Namespace
