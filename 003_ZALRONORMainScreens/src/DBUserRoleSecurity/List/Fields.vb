' Builds the controls for a role-permissions list screen: header labels, a collapsible filter
' panel with two filter combo boxes, a single tab, and a grid whose columns are declared in the
' nested Grid_Columns structure. The constructor creates everything in one pass and exposes the
' pieces through properties, most of which implement IFields. The screen code that holds the
' object reads these controls instead of building them. Column definitions live in Shared
' properties, so every Fields instance shares them and the most recent constructor call wins. The
' grid gets the column structure by type, and the tab strip is built last so its key handlers can
' be bound to the configuration passed in.
Imports System.Drawing.Design
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Calendars
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Traveler
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Toolbars
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Imports System.ComponentModel
Imports RalnoRo.WinForms.Controls.Base


Namespace DBUserRoleSecurity.List

    ''' <summary>
    ''' The constructor fills every property except IsUserDefinedFilter; the rest each hold a
    ''' control or value created there.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Stored only so the tab strip's custom key handlers can be wired at the end of the
        ''' constructor; nothing else in the class reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)
            ' Assigned first; the property is Integer?, so it would stay Nothing without this
            ' line.
            AppScreenID = 752
            ' Stored before any control is built because the constructor's last statement needs
            ' it.
            _cfg = configuration

            ' The title and sub-title pass 14 and 12 as the first StyleHelper.GetFont argument;
            ' the sub-title gets only its font and yellow colour here, no caption.
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Role Permissions"
            }

            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = System.Drawing.Color.Yellow
            }

            ' The caption is composed once, at construction, as display name, " - ", then role; it
            ' is a plain string, so it will not follow a later change of user unless reassigned.
            ' AutoSize is off and alignment is top-right, so the text sits against the right edge
            ' of whatever width the layout gives the label.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
               .Font = StyleHelper.GetFont(8.25F, False, False),
               .ForeColor = System.Drawing.Color.White,
               .TextAlignment = System.Drawing.ContentAlignment.TopRight
           }

            ' The expanded and collapsed filter states each get their own "Filters" label; only
            ' the collapsed one is vertical.
            FilterPanelExpandedFilterLabel = New Label With {
                        .Caption = "Filters",
                        .Font = StyleHelper.GetFont(14, False, False),
                        .ForeColor = System.Drawing.Color.White
                    }

            FilterPanelCollapsedFilterLabel = New Label With {
                        .Caption = "Filters",
                        .Font = StyleHelper.GetFont(14, False, False),
                        .ForeColor = System.Drawing.Color.White,
                        .TextOrientation = Orientation.Vertical
                    }

            ' All four filter-panel buttons use height 29; "<<" collapses the panel and ">>"
            ' expands it.
            FilterPanelCollapseButton = New Button() With {
                        .Caption = "<<",
                        .Height = 29
                    }
            FilterPanelExpandButton = New Button() With {
                        .Caption = ">>",
                        .Height = 29
                    }
            ' In the Windows Forms access-key style, the ampersand marks the next letter, giving
            ' Alt+F for Filter and Alt+L for Clear.
            FilterPanelFilterButton = New Button() With {
                        .Caption = "&Filter",
                        .Height = 29
                    }
            FilterPanelClearButton = New Button() With {
                        .Caption = "C&lear",
                        .Height = 29
                    }

            ' The validation text uses size 8 with the second GetFont flag set, in the
            ' three-argument RGB colour (255, 247, 91), which is fully opaque.
            Filter_ValidationLabel = New Label With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True, False),
                .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)
                    }

            ' These three labels get ReadWrite design permission explicitly; the header labels and
            ' the filter-panel buttons get no such assignment in this constructor.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite

            'Tabs
            GridTab = New Tab() With {
                    .Name = "Grid",
                    .Caption = "Role Permissions"
                }
            ' The tab uses the same "Admin" string that is passed to the visible columns and the
            ' grid, so renaming the group means changing every occurrence in this file.
            GridTab.ControlPermissions.SecurityGroup = "Admin"

            'ComboBoxes
            UserRoleIDFilterComboBox = New ComboBox() With {
                        .Name = "UserRoleIDFilterComboBox",
                        .IsFilter = True,
                        .Height = 23
                    }

            ' Each filter combo box is flagged IsFilter and paired with a white caption label, and
            ' both get ReadWrite design permission. These filter controls are not IFields members,
            ' so code that holds only the interface cannot reach them.
            UserRoleIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
            UserRoleIDFilterComboBox_Label = New Label() With {
                            .ForeColor = System.Drawing.Color.White,
                            .Caption = "User Role:"
                        }
            UserRoleIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite

            ' Follows the same pattern as the user-role filter, with a Name that matches its
            ' property name.
            SecurityGroupIDFilterComboBox = New ComboBox() With {
                            .Name = "SecurityGroupIDFilterComboBox",
                            .IsFilter = True,
                            .Height = 23
                        }

            SecurityGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
            SecurityGroupIDFilterComboBox_Label = New Label() With {
                    .ForeColor = System.Drawing.Color.White,
                    .Caption = "Security Group:"
                }
            SecurityGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite


            ' Six bookkeeping columns named by literal strings, all Text type and Hidden.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only bookkeeping column with extra settings: the value 21 and a Telerik left
            ' pin, which keeps it at the grid's left edge during horizontal scrolling.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Data columns take their names from constants on DBUserRoleSecurity_List.Fields, a
            ' different type from this class, so renaming a field there renames the column here.
            ' IsUserDefined (a CheckBox) and the three ID columns (Number) are Hidden.
            Grid_Columns.IsUserDefined = New GridColumn(DBUserRoleSecurity_List.Fields.ISUSERDEFINED, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SecurityGroupID = New GridColumn(DBUserRoleSecurity_List.Fields.SECURITYGROUPID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.UserRoleID = New GridColumn(DBUserRoleSecurity_List.Fields.USERROLEID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.UserRoleSecurityID = New GridColumn(DBUserRoleSecurity_List.Fields.USERROLESECURITYID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Visible columns are ReadOnly and take a header caption, a numeric argument (25 here)
            ' and the "Admin" group.
            Grid_Columns.UserRoleName = New GridColumn(DBUserRoleSecurity_List.Fields.USERROLENAME, ColumnType.Text, "User Role", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


            ' The numeric argument is 45 here, against 25 for the other three visible columns.
            Grid_Columns.SecurityGroupName = New GridColumn(DBUserRoleSecurity_List.Fields.SECURITYGROUPNAME, ColumnType.Text, "Security Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 45, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


            Grid_Columns.PermissionTypeName = New GridColumn(DBUserRoleSecurity_List.Fields.PERMISSIONTYPENAME, ColumnType.Text, "Permission Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


            ' "Last Updated By" reads the single LASTUPDATEDTEXT field.
            Grid_Columns.LastUpdatedText = New GridColumn(DBUserRoleSecurity_List.Fields.LASTUPDATEDTEXT, ColumnType.Text, "Last Updated By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


            ' This is the only Button column and the only column that is ReadWrite. Its caption is
            ' ">>", it takes 28, and a right pin keeps each row's edit control at the right edge.
            ' Its name is a literal string, not one of the DBUserRoleSecurity_List constants.
            Grid_Columns.EditDBUserRoleSecurityButton = New GridColumn("GRID_EDITDBUSERROLESECURITYBUTTON", ColumnType.Button, ">>", 28, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Built only after every Grid_Columns property is assigned, and given the structure's
            ' type. The third argument is the USERROLESECURITYID constant, which also names the
            ' hidden UserRoleSecurityID column.
            Grid = New Grid("Grid", GetType(Grid_Columns), DBUserRoleSecurity_List.Fields.USERROLESECURITYID, PermissionType.ReadWrite, False, False, False, False, False, False, "Admin", False, Nothing, Nothing, Nothing, False, False)

            ' A strip with one tab. The "Grid" argument repeats GridTab.Name, so keep the two in
            ' step if either changes.
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")


            ' Must run last: it needs the finished TabStrip and the configuration stored at the
            ' start.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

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
        ''' Nullable, but the constructor always sets it.
        ''' </summary>
        Public Property AppScreenID As Integer? Implements IFields.AppScreenID

        Public Property Tabs As TabStrip Implements IFields.Tabs

        Public Property GridTab As Tab Implements IFields.GridTab


        ''' <summary>
        ''' Defined only on the concrete class; unlike the properties above, these four do not
        ''' implement IFields members.
        ''' </summary>
        Public Property UserRoleIDFilterComboBox As ComboBox
        Public Property UserRoleIDFilterComboBox_Label As Label
        Public Property SecurityGroupIDFilterComboBox As ComboBox
        Public Property SecurityGroupIDFilterComboBox_Label As Label
        ''' <summary>
        ''' Never assigned in this class, so it stays False unless the host sets it.
        ''' </summary>
        Public Property IsUserDefinedFilter As Boolean Implements IFields.IsUserDefinedFilter
        Public Property Grid As Grid Implements IFields.Grid

        ''' <summary>
        ''' Holds the column definitions as Shared properties, so one set exists per application
        ''' domain. Each Fields constructor overwrites all of them, so a second screen instance
        ''' replaces the objects the first one assigned.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property IsUserDefined As GridColumn
            Public Shared Property SecurityGroupID As GridColumn
            Public Shared Property UserRoleID As GridColumn
            Public Shared Property UserRoleSecurityID As GridColumn
            Public Shared Property UserRoleName As GridColumn
            Public Shared Property SecurityGroupName As GridColumn
            Public Shared Property PermissionTypeName As GridColumn
            Public Shared Property LastUpdatedText As GridColumn
            Public Shared Property EditDBUserRoleSecurityButton As GridColumn
        End Structure
    End Class

End Namespace
