' Builds, in one constructor, every control the user list screen needs: the header labels, the
' filter panel, two tabs, the add button, three filter inputs, the grid columns and the grid. The
' controls are exposed as properties so other code can place and wire them. The grid is given the
' Grid_Columns type rather than a list, and the column objects live in shared properties of that
' structure. Those columns must therefore be assigned before the grid is built. The stored
' configuration is used only at the end, when the tab strip's key handlers are hooked up.
Option Explicit On
Option Infer Off
Option Strict On

Imports ZALRONOR.Common
Imports RalnoRo
Imports RalnoRo.WinForms
Imports Telerik.WinControls.UI

Namespace DBUser.List

    ''' <summary>
    ''' Holds the screen's controls, both those IFields requires and the screen-specific ones. Every
    ''' control is created in the constructor, so each property holds a ready control once New
    ''' returns, apart from the two properties the constructor leaves alone.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Stored at construction and read-only afterwards. The only use in this class is passing
        ''' it to the tab strip's custom key handlers.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region " Interface Properties "

        ''' <summary>
        ''' Members IFields requires. Only this class's constructor sets captions, fonts and colours
        ''' on them.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
        Public Property FilterPanelClearButton As WinForms.Controls.Buttons.Button Implements IFields.FilterPanelClearButton
        Public Property FilterPanelFilterButton As WinForms.Controls.Buttons.Button Implements IFields.FilterPanelFilterButton
        Public Property FilterPanelExpandedFilterLabel As WinForms.Controls.Labels.Label Implements IFields.FilterPanelExpandedFilterLabel
        Public Property FilterPanelCollapsedFilterLabel As WinForms.Controls.Labels.Label Implements IFields.FilterPanelCollapsedFilterLabel
        Public Property FilterPanelCollapseButton As WinForms.Controls.Buttons.Button Implements IFields.FilterPanelCollapseButton
        Public Property FilterPanelExpandButton As WinForms.Controls.Buttons.Button Implements IFields.FilterPanelExpandButton
        Public Property Filter_ValidationLabel As WinForms.Controls.Labels.Label Implements IFields.Filter_ValidationLabel
        ''' <summary>
        ''' Nullable, but initialised to 750 as the object is created, so it is not Nothing unless a
        ''' caller clears it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 750 Implements IFields.AppScreenID
#End Region

#Region " Declared Controls "

        ''' <summary>
        ''' Holds GridTab and ReportTab in that order, with GridTab named "Grid" as the initially
        ''' selected tab.
        ''' </summary>
        Public Property Tabs As WinForms.Layout.Tabs.TabStrip
        Public Property GridTab As WinForms.Layout.Tabs.Tab
        Public Property ReportTab As WinForms.Layout.Tabs.Tab

        ''' <summary>
        ''' The constructor does not set this, so it holds Nothing until a caller assigns it.
        ''' </summary>
        Public Property Report_TabReport As ZALRONOR.Common.Reports.DBUser.Excel.Report

        ''' <summary>
        ''' Marked as a data action and limited to the "Admin" security group.
        ''' </summary>
        Public Property AddDBUserButton As WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Each filter input is flagged IsFilter and paired with a white caption label. Both the
        ''' input and its label get the Visible design permission.
        ''' </summary>
        Public Property UserRoleIDFilterComboBox As WinForms.Controls.ComboBoxes.ComboBox
        Public Property UserRoleIDFilterComboBox_Label As WinForms.Controls.Labels.Label
        Public Property IsActiveFilterCheckBox As WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsActiveFilterCheckBox_Label As WinForms.Controls.Labels.Label
        Public Property DBSearchTextFilterTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Not touched here, so it keeps the Boolean default of False until set elsewhere.
        ''' </summary>
        Public Property IsNotSystemFilter As Boolean

        ''' <summary>
        ''' Every member is Shared, so all Fields instances see the same column objects.
        ''' Constructing another Fields replaces them for every earlier instance as well.
        ''' </summary>
        Friend Structure Grid_Columns ' PLACE ALL COLUMNS IN THIS STRUCTURE AND NO FURTHER IN THE CODE (same as the column names in the stored proc)
            ''' <summary>
            ''' Bookkeeping columns take their names from literal strings rather than data-layer
            ''' constants. They have no header text and a NotSet permission. Only COLUMN_ERRORBUTTON
            ''' gets a width (21) and is pinned left.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Data columns with no header text and a NotSet permission, unlike the captioned
            ''' columns below, which are VisibleAndEditable. DBUserID is also the key field passed
            ''' to the grid.
            ''' </summary>
            Public Shared Property DBUserID As WinForms.Controls.Grids.GridColumn
            Public Shared Property IsNotSystem As WinForms.Controls.Grids.GridColumn
            Public Shared Property IsValidAndVerified As WinForms.Controls.Grids.GridColumn
            Public Shared Property TrafficLightID As WinForms.Controls.Grids.GridColumn

            Public Shared Property UserRoleID As WinForms.Controls.Grids.GridColumn

            Public Shared Property UserName As WinForms.Controls.Grids.GridColumn
            Public Shared Property DisplayName As WinForms.Controls.Grids.GridColumn
            Public Shared Property UserInitials As WinForms.Controls.Grids.GridColumn
            Public Shared Property UserRoleName As WinForms.Controls.Grids.GridColumn
            Public Shared Property TeamRoleName As WinForms.Controls.Grids.GridColumn
            Public Shared Property EmailAddress As WinForms.Controls.Grids.GridColumn
            Public Shared Property OfficePhone As WinForms.Controls.Grids.GridColumn
            Public Shared Property IsActive As WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Button columns named with "GRID_" literals that match no data-layer field. Both are
            ''' pinned right and get fixed widths of 107 and 28.
            ''' </summary>
            Public Shared Property ResetPasswordButton As WinForms.Controls.Grids.GridColumn
            Public Shared Property EditDBUserButton As WinForms.Controls.Grids.GridColumn

        End Structure

        ''' <summary>
        ''' Built last in the constructor from the Grid_Columns type, after every shared column has
        ''' been assigned.
        ''' </summary>
        Public Property Grid As WinForms.Controls.Grids.Grid

#End Region

        ''' <summary>
        ''' Order matters. The columns are created before the grid that receives their type,
        ''' IsValidAndVerified before ResetPasswordButton, and both tabs before the tab strip that
        ''' lists them.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            ' Title label, 14 point white. The subtitle below gets a smaller yellow font and no
            ' caption, so its text has to be set by other code.
            HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label With {
                .Font = WinForms.Helpers.StyleHelper.GetFont(14.0!),
                .ForeColor = Color.White,
                .Caption = "Users"
            }

            HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label With {
                .Font = WinForms.Helpers.StyleHelper.GetFont(12.0!),
                .ForeColor = Color.Yellow
            }

            ' The caption is built once from the current user's display name and role, for example
            ' "Name - Role", and is not refreshed if the current user changes later. AutoSize is
            ' off, so the text sits top-right within whatever bounds the layout gives it.
            HeaderPanelUserInfoLabel = New WinForms.Controls.Labels.Label With {
                .Caption = String.Concat(Settings.WFSV.CurrentUser.DisplayName, " - ", Settings.WFSV.CurrentUser.UserRole),
                .AutoSize = False,
                .Font = WinForms.Helpers.StyleHelper.GetFont(8.25!),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            ' Both filter labels share the caption and font. The only difference is that the
            ' second is drawn vertically.
            FilterPanelExpandedFilterLabel = New WinForms.Controls.Labels.Label With {
                .Caption = "Filters",
                .Font = WinForms.Helpers.StyleHelper.GetFont(14.0!),
                .ForeColor = Color.White
            }

            FilterPanelCollapsedFilterLabel = New WinForms.Controls.Labels.Label With {
                .Caption = "Filters",
                .Font = WinForms.Helpers.StyleHelper.GetFont(14.0!),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

            ' The panel buttons share a height of 29, matching AddDBUserButton. The filter inputs
            ' use 23.
            FilterPanelCollapseButton = New WinForms.Controls.Buttons.Button With {
                .Caption = "<<",
                .Height = 29
            }

            FilterPanelExpandButton = New WinForms.Controls.Buttons.Button With {
                .Caption = ">>",
                .Height = 29
            }

            FilterPanelFilterButton = New WinForms.Controls.Buttons.Button With {
                .Caption = "&Filter",
                .Height = 29
            }

            FilterPanelClearButton = New WinForms.Controls.Buttons.Button With {
                .Caption = "C&lear",
                .Height = 29
            }

            ' Starts with no caption and a bold 8 point font, so it stays blank until validation
            ' code fills it in.
            Filter_ValidationLabel = New WinForms.Controls.Labels.Label With {
                .Caption = "",
                .Font = WinForms.Helpers.StyleHelper.GetFont(8.0!, True),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

            ' These labels get the Visible design permission explicitly. The header labels and
            ' panel buttons are left at their defaults.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Visible
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Visible
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Visible

            ' The tab names "Grid" and "Report" are identifiers. "Grid" must match the
            ' selected-tab argument given to the tab strip below.
            GridTab = New WinForms.Layout.Tabs.Tab With {.Name = "Grid", .Caption = "Users"}
            GridTab.ControlPermissions.SecurityGroup = "Admin"
            ReportTab = New WinForms.Layout.Tabs.Tab With {.Name = "Report", .Caption = "Report"}
            ReportTab.ControlPermissions.SecurityGroup = "Admin"

            AddDBUserButton = New WinForms.Controls.Buttons.Button With {.Caption = "&Add User", .Name = "AddDBUser", .Height = 29, .IsDataAction = True}
            AddDBUserButton.ControlPermissions.SecurityGroup = "Admin"

            UserRoleIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "UserRoleIDFilterComboBox", .IsFilter = True, .Height = 23}
            UserRoleIDFilterComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Visible
            UserRoleIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "User Role:"}
            UserRoleIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Visible
            IsActiveFilterCheckBox = New WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
            IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Visible
            IsActiveFilterCheckBox_Label = New WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Active Only?:"}
            IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Visible
            DBSearchTextFilterTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
            DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Visible
            DBSearchTextFilterTextBox_Label = New WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Search:"}
            DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Visible

            ' Every column constructor takes the same long positional argument list. Comparing
            ' calls shows which slots each column changes: header text in the third, width in the
            ' fourth, pinned side in the fifth, permission in the sixth and security group in the
            ' fourteenth.
            Fields.Grid_Columns.COLUMN_ISVALID = New WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.NotSet, False, False, False, False, Nothing, Nothing, Nothing, Nothing, WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.COLUMN_HASCHANGED = New WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.NotSet, False, False, False, False, Nothing, Nothing, Nothing, Nothing, WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.COLUMN_ISDELETED = New WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.NotSet, False, False, False, False, Nothing, Nothing, Nothing, Nothing, WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.COLUMN_ERRORFLAG = New WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.NotSet, False, False, False, False, Nothing, Nothing, Nothing, Nothing, WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.COLUMN_ERRORBUTTON = New WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, WinForms.Security.PermissionType.NotSet, False, False, False, False, Nothing, Nothing, Nothing, Nothing, WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.COLUMN_ERRORTEXT = New WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.NotSet, False, False, False, False, Nothing, Nothing, Nothing, Nothing, WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Data columns take their names from the DBUser_List field constants, so each one
            ' lines up with a result column of the same name.
            Fields.Grid_Columns.DBUserID = New WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.DBUser_List.Fields.DBUserID, WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.NotSet, False, False, False, False, Nothing, Nothing, Nothing, Nothing, WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.IsNotSystem = New WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.DBUser_List.Fields.IsNotSystem, WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.NotSet, False, False, False, False, Nothing, Nothing, Nothing, Nothing, WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.IsValidAndVerified = New WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.DBUser_List.Fields.IsValidAndVerified, WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.NotSet, False, False, False, False, Nothing, Nothing, Nothing, Nothing, WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.TrafficLightID = New WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.DBUser_List.Fields.TrafficLightID, WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.NotSet, False, False, False, False, Nothing, Nothing, Nothing, Nothing, WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


            Fields.Grid_Columns.UserRoleID = New WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.DBUser_List.Fields.UserRoleID, WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.NotSet, False, False, False, False, Nothing, Nothing, Nothing, Nothing, WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


            ' The captioned text columns differ only in header text and the integer in the
            ' eleventh slot: 25, 30, 4, 25, 25, 100 and 50 in order. All are restricted to
            ' "Admin".
            Fields.Grid_Columns.UserName = New WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.DBUser_List.Fields.UserName, WinForms.Controls.Grids.ColumnType.Text, "Username", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.VisibleAndEditable, False, False, False, False, 25, Nothing, Nothing, "Admin", WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.DisplayName = New WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.DBUser_List.Fields.DisplayName, WinForms.Controls.Grids.ColumnType.Text, "Display Name", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.VisibleAndEditable, False, False, False, False, 30, Nothing, Nothing, "Admin", WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.UserInitials = New WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.DBUser_List.Fields.UserInitials, WinForms.Controls.Grids.ColumnType.Text, "Initials", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.VisibleAndEditable, False, False, False, False, 4, Nothing, Nothing, "Admin", WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.UserRoleName = New WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.DBUser_List.Fields.UserRoleName, WinForms.Controls.Grids.ColumnType.Text, "User Role", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.VisibleAndEditable, False, False, False, False, 25, Nothing, Nothing, "Admin", WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.TeamRoleName = New WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.DBUser_List.Fields.TeamRoleName, WinForms.Controls.Grids.ColumnType.Text, "Team Role", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.VisibleAndEditable, False, False, False, False, 25, Nothing, Nothing, "Admin", WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.EmailAddress = New WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.DBUser_List.Fields.EmailAddress, WinForms.Controls.Grids.ColumnType.Text, "Email Address", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.VisibleAndEditable, False, False, False, False, 100, Nothing, Nothing, "Admin", WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.OfficePhone = New WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.DBUser_List.Fields.OfficePhone, WinForms.Controls.Grids.ColumnType.Text, "Office Phone", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.VisibleAndEditable, False, False, False, False, 50, Nothing, Nothing, "Admin", WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the other captioned columns, this checkbox column sets a fixed width of 60,
            ' leaves the eleventh slot empty and centres its content.
            Fields.Grid_Columns.IsActive = New WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.DBUser_List.Fields.IsActive, WinForms.Controls.Grids.ColumnType.CheckBox, "Active?", 60, PinnedColumnPosition.None, WinForms.Security.PermissionType.VisibleAndEditable, False, False, False, False, Nothing, Nothing, Nothing, "Admin", WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The last argument references IsValidAndVerified, so that column must already be
            ' assigned. If this line ran first, Nothing would be passed. It also sets True in the
            ' eighth slot, where the edit button sets the seventh.
            Fields.Grid_Columns.ResetPasswordButton = New WinForms.Controls.Grids.GridColumn("GRID_RESETPASSWORDBUTTON", WinForms.Controls.Grids.ColumnType.Button, "Reset Password", 107, PinnedColumnPosition.Right, WinForms.Security.PermissionType.Visible, False, True, False, False, Nothing, Nothing, Nothing, "Admin", WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Fields.Grid_Columns.IsValidAndVerified)
            Fields.Grid_Columns.EditDBUserButton = New WinForms.Controls.Grids.GridColumn("GRID_EDITDBUSERBUTTON", WinForms.Controls.Grids.ColumnType.Button, ">>", 28, PinnedColumnPosition.Right, WinForms.Security.PermissionType.Visible, True, False, False, False, Nothing, Nothing, Nothing, "Admin", WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Receives the Grid_Columns type, the DBUserID field as its key column, and the
            ' "Admin" security group.
            Grid = New WinForms.Controls.Grids.Grid("Grid", GetType(Fields.Grid_Columns), Common.DAL.Silos.DBUser_List.Fields.DBUserID, WinForms.Security.PermissionType.Visible, False, False, True, False, True, False, "Admin", False, Nothing, Nothing, Nothing, False, False)

            ' The tab list is built from the two tabs created above, and "Grid" selects the tab
            ' whose Name is "Grid".
            Tabs = New WinForms.Layout.Tabs.TabStrip(New List(Of WinForms.Layout.Tabs.Tab)({GridTab, ReportTab}), "Grid")
            ' The only place the stored configuration is used. It runs after the tab strip exists,
            ' so it has to stay after the line above.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub


    End Class

End Namespace
