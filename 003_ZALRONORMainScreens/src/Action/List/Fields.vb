' Builds every control for a list screen of contact-log actions inside a single constructor. The
' controls are the header labels, a filter panel that can collapse, filter inputs, two add
' buttons, and a grid held in a tab strip with one tab. No events are wired and no data is loaded
' here; other code reaches the controls through properties. Only some of those properties are
' exposed through IFields. Grid columns are stored as shared properties of the nested Grid_Columns
' structure, so each new instance overwrites them, and they are all assigned before the Grid is
' built from that type.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Grids.DAL
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Enumerations
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI

Namespace Action.List

    ''' <summary>
    ''' Each property is filled exactly once by the constructor. The header, filter-panel, Tabs and
    ''' Grid properties satisfy IFields. The add buttons, filter inputs and GridTab are reachable
    ''' only through this class type.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Used only once, when the constructor ends by handing it to the tab strip's
        ''' UseCustomKeyHandlers. It is ReadOnly, so the instance keeps whatever configuration it
        ''' was built with.
        ''' </summary>
        Private ReadOnly _cfg As RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' This property is not part of IFields and nothing in this class reads it. It is nullable,
        ''' and every instance starts at 800 unless a caller assigns another value or Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 800

#Region " Header Panel "
        ''' <summary>
        ''' The three header labels are exposed through IFields and created at the start of the
        ''' constructor.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel
#End Region

#Region " Filter Panel "
        ''' <summary>
        ''' Filter panel controls are exposed through IFields. The expanded and collapsed title
        ''' labels, and the collapse and expand buttons, come in pairs for the panel's two states.
        ''' </summary>
        Public Property FilterPanelClearButton As Buttons.Button Implements IFields.FilterPanelClearButton
        Public Property FilterPanelFilterButton As Buttons.Button Implements IFields.FilterPanelFilterButton
        Public Property FilterPanelExpandedFilterLabel As Labels.Label Implements IFields.FilterPanelExpandedFilterLabel
        Public Property FilterPanelCollapsedFilterLabel As Labels.Label Implements IFields.FilterPanelCollapsedFilterLabel
        Public Property FilterPanelCollapseButton As Buttons.Button Implements IFields.FilterPanelCollapseButton
        Public Property FilterPanelExpandButton As Buttons.Button Implements IFields.FilterPanelExpandButton
        ''' <summary>
        ''' The validation label starts with an empty caption, so it shows nothing until other code
        ''' writes a message into it.
        ''' </summary>
        Public Property Filter_ValidationLabel As Labels.Label Implements IFields.Filter_ValidationLabel
#End Region

#Region " Tabs "
        ''' <summary>
        ''' Assigned last in the constructor, because it is built from GridTab, which must already
        ''' exist.
        ''' </summary>
        Public Property Tabs As TabStrip Implements IFields.Tabs
#End Region

        ''' <summary>
        ''' The order of steps matters here. GridTab must exist before Tabs is built. IsClient and
        ''' IsSupplier must be assigned before the dropdown column reads them. Every Grid_Columns
        ''' property must be set before the Grid receives that type.
        ''' </summary>
        Public Sub New(configuration As RalnoRo.WinForms.Base.Configuration)
            _cfg = configuration

#Region " Header Panel "
            ' The three header labels call GetFont with 14, 12 and 8.25, all with the same two
            ' False flags. Only the title is given a fixed caption here.
            Me.HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Actions"
            }

            ' No caption is set, so the subtitle keeps the Label default until other code fills it
            ' in.
            Me.HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' The caption is read from Settings.WFSV.CurrentUser once, when the object is built,
            ' and does not follow later changes to the user. A user with display name X and role Y
            ' is shown as "X - Y". AutoSize is off so the top-right alignment has a fixed box to
            ' align within.
            Me.HeaderPanelUserInfoLabel = New Label With {
                .Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25!, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }
#End Region

#Region " Filter Panel "
            ' Both filter titles read "Filters". This one is horizontal, for the expanded panel.
            Me.FilterPanelExpandedFilterLabel = New Labels.Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White
            }

            ' Same caption, font and colour as the expanded label, but set vertical so it fits the
            ' narrow strip of the collapsed panel.
            Me.FilterPanelCollapsedFilterLabel = New Labels.Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

            ' "<<" and ">>" mark collapse and expand. All buttons in this class share a height of
            ' 29, while the filter inputs use 23.
            Me.FilterPanelCollapseButton = New Buttons.Button With {
                .Caption = "<<",
                .Height = 29
            }

            Me.FilterPanelExpandButton = New Buttons.Button With {
                .Caption = ">>",
                .Height = 29
            }

            ' The ampersand marks the access-key letter in the usual WinForms way. "&Filter" marks
            ' F, and "C&lear" marks L.
            Me.FilterPanelFilterButton = New Buttons.Button With {
                .Caption = "&Filter",
                .Height = 29
            }

            Me.FilterPanelClearButton = New Buttons.Button With {
                .Caption = "C&lear",
                .Height = 29
            }

            ' This is the only label whose second GetFont argument is True. FromArgb with three
            ' values gives an opaque colour.
            Me.Filter_ValidationLabel = New Labels.Label With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True, False),
                .ForeColor = Color.FromArgb(255, 247, 91)
                }

            ' Only the three filter labels get a design permission of Visible here. The filter
            ' panel buttons are left at their default.
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible
#End Region

#Region " Tabs "
            ' The tab is named "Grid", and that name is later passed to the TabStrip as its second
            ' argument.
            Me.GridTab = New Tab() With {
                .Name = "Grid",
                .Caption = "Actions"
            }
            ' Tab, add buttons and the data columns all use the "Clients" security group.
            Me.GridTab.ControlPermissions.SecurityGroup = "Clients"

            ' The Name set here ("AddContactLog_Client") differs from the property name. Code that
            ' matches controls by Name must use this string. The caption marks A as the access
            ' key.
            Me.AddContactLog_ClientButton = New Buttons.Button With {
                .Caption = "&Add Client Action",
                .Name = "AddContactLog_Client",
                .Height = 29,
                .IsDataAction = True
            }
            Me.AddContactLog_ClientButton.ControlPermissions.SecurityGroup = "Clients"

            ' This mirrors the client button. Its security group is also "Clients", and its access
            ' key is P.
            Me.AddContactLog_SupplierButton = New Buttons.Button With {
                .Caption = "Add Su&pplier Action",
                .Name = "AddContactLog_Supplier",
                .Height = 29,
                .IsDataAction = True
            }
            Me.AddContactLog_SupplierButton.ControlPermissions.SecurityGroup = "Clients"

            ' This is the only filter marked IsRequired. Its label carries a trailing "*" to
            ' match, while the other filters are optional.
            Me.ActionFilterIDFilterComboBox = New ComboBox With {
                .Name = "ActionFilterIDFilterComboBox",
                .IsRequired = True,
                .IsFilter = True,
                .Height = 23
            }
            Me.ActionFilterIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible

            ' Each filter input has a white label beside it. Every input and label gets a design
            ' permission of Visible.
            Me.ActionFilterIDFilterComboBox_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "Show Actions: *"
            }
            Me.ActionFilterIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

            ' This is an optional combo, unlike the action filter, so it can be left empty.
            Me.ActionByUIDFilterComboBox = New ComboBox With {
                .Name = "ActionByUIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            Me.ActionByUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible

            Me.ActionByUIDFilterComboBox_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "Action By:"
            }
            Me.ActionByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

            ' This is an optional client filter. The supplier combo below has the same settings.
            Me.ClientIDFilterComboBox = New ComboBox With {
                .Name = "ClientIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            Me.ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible

            Me.ClientIDFilterComboBox_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "Client:"
            }
            Me.ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

            Me.SupplierIDFilterComboBox = New ComboBox With {
                .Name = "SupplierIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            Me.SupplierIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible

            Me.SupplierIDFilterComboBox_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "Supplier:"
            }
            Me.SupplierIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

            ' This is the only free-text filter. It is a NonMaskedTextBox, so it has no input mask
            ' and accepts any text typed.
            Me.SubjectFilterTextBox = New NonMaskedTextBox With {
                .Name = "SubjectFilterTextBox",
                .IsFilter = True,
                .Height = 23
            }
            Me.SubjectFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible

            Me.SubjectFilterTextBox_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "Search:"
            }
            Me.SubjectFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible
#End Region

#Region "Grid"
            ' These six bookkeeping columns use literal names instead of
            ' ContactLog_ActionList.Fields constants. All of them are PermissionType.Hidden.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                         ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This differs from the other bookkeeping columns only by the value 21 and by being
            ' pinned to the left edge.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden,
                                                             False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                             ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Hidden data columns are keyed by ContactLog_ActionList.Fields constants, so they can
            ' carry values the grid needs without showing them. Integer is used for IDs and
            ' Boolean for the IsClient and IsSupplier flags.
            Grid_Columns.ActionByUID = New GridColumn(ContactLog_ActionList.Fields.ACTIONBYUID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ActionFilterID = New GridColumn(ContactLog_ActionList.Fields.ACTIONFILTERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                         ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientID = New GridColumn(ContactLog_ActionList.Fields.CLIENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                   False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ContactLogID = New GridColumn(ContactLog_ActionList.Fields.CONTACTLOGID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                       False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                       ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsClient and IsSupplier must be assigned before GridDropdownButton is built. Its
            ' menu items read these shared properties when they are constructed, and would capture
            ' Nothing if this order were swapped.
            Grid_Columns.IsClient = New GridColumn(ContactLog_ActionList.Fields.ISCLIENT, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                   False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsSupplier = New GridColumn(ContactLog_ActionList.Fields.ISSUPPLIER, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                     False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                     ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SupplierID = New GridColumn(ContactLog_ActionList.Fields.SUPPLIERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                     False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                     ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(ContactLog_ActionList.Fields.TRAFFICLIGHTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                         ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Visible columns use PermissionType.Enabled and the "Clients" group. Each one passes
            ' a third-argument caption and a number in the eleventh position.
            Grid_Columns.ContactName = New GridColumn(ContactLog_ActionList.Fields.CONTACTNAME, ColumnType.Text, "Contact", Nothing, PinnedColumnPosition.None, PermissionType.Enabled,
                                                      False, False, False, False, 101, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing,
                                                      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This column is typed Text but carries the pattern "dd MMM yyyy" twice. The pattern
            ' gives a two-digit day, a three-letter month and a four-digit year, and the cell is
            ' centred.
            Grid_Columns.ActionDate = New GridColumn(ContactLog_ActionList.Fields.ACTIONDATE, ColumnType.Text, "Action Date", 90, PinnedColumnPosition.None, PermissionType.Enabled,
                                                     False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing,
                                                     ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            Grid_Columns.ActionByUserInitials = New GridColumn(ContactLog_ActionList.Fields.ACTIONBYUSERINITIALS, ColumnType.Text, "Action By", Nothing, PinnedColumnPosition.None, PermissionType.Enabled,
                                                               False, False, False, False, 4, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing,
                                                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ActionPriorityName = New GridColumn(ContactLog_ActionList.Fields.ACTIONPRIORITYNAME, ColumnType.Text, "Priority", Nothing, PinnedColumnPosition.None, PermissionType.Enabled,
                                                             False, False, False, False, 15, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing,
                                                             ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.CompanyName = New GridColumn(ContactLog_ActionList.Fields.COMPANYNAME, ColumnType.Text, "Client / Supplier", Nothing, PinnedColumnPosition.None, PermissionType.Enabled,
                                                      False, False, False, False, 100, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing,
                                                      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Subject = New GridColumn(ContactLog_ActionList.Fields.SUBJECT, ColumnType.Text, "Subject", Nothing, PinnedColumnPosition.None, PermissionType.Enabled,
                                                  False, False, False, False, 50, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing,
                                                  ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The vbCrLf splits the caption, so the header reads "Logged" over "By".
            Grid_Columns.AddedByUserDisplayName = New GridColumn(ContactLog_ActionList.Fields.ADDEDBYUSERDISPLAYNAME, ColumnType.Text, "Logged" & vbCrLf & "By", Nothing, PinnedColumnPosition.None, PermissionType.Enabled,
                                                                 False, False, False, False, 30, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing,
                                                                 ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This uses the date pattern above with "ddd " added in front, so an abbreviated
            ' weekday name appears before the date.
            Grid_Columns.AddedDateTime = New GridColumn(ContactLog_ActionList.Fields.ADDEDDATETIME, ColumnType.Text, "Logged Date", 140, PinnedColumnPosition.None, PermissionType.Enabled,
                                                        False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing,
                                                        ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "ddd dd MMM yyyy", "ddd dd MMM yyyy", Nothing)
            Grid_Columns.ContactLogStatusName = New GridColumn(ContactLog_ActionList.Fields.CONTACTLOGSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.None, PermissionType.Enabled,
                                                               False, False, False, False, 9, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing,
                                                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' This column is pinned right and uses the "Universal Full Access" group. Each menu
            ' item is paired with IsClient or IsSupplier as its last argument. The two log items
            ' pass True in the sixth position and the two edit items pass False. The supplier edit
            ' item is the only one in the "Suppliers" group.
            Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.Visible,
                                                             False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing,
                                                             ContentAlignment.MiddleLeft, Nothing, Nothing,
                                                             New System.Collections.Generic.List(Of DropDownButtonMenuItem) From {
                                                                 New DropDownButtonMenuItem("GRID_EDITCONTACTLOG_CLIENTBUTTON", "Client Log >>", Nothing, "GridDropdownButton", "Clients", True, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsClient),
                                                                 New DropDownButtonMenuItem("GRID_EDITCONTACTLOG_SUPPLIERBUTTON", "Supplier Log >>", Nothing, "GridDropdownButton", "Clients", True, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsSupplier),
                                                                 New DropDownButtonMenuItem("GRID_EDITCLIENTBUTTON", "Client >>", Nothing, "GridDropdownButton", "Clients", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsClient),
                                                                 New DropDownButtonMenuItem("GRID_EDITSUPPLIERBUTTON", "Supplier >>", Nothing, "GridDropdownButton", "Suppliers", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsSupplier)
                                                             },
                                                             Nothing, Nothing, Nothing)

            ' Grid gets the Grid_Columns type rather than a column list, so all of that
            ' structure's shared properties are assigned above before this call. CONTACTLOGID is
            ' passed in, the same field behind the hidden ContactLogID column. "Clients" is the
            ' security group again.
            Me.Grid = New Grid("Grid", GetType(Grid_Columns), ContactLog_ActionList.Fields.CONTACTLOGID, PermissionType.Visible,
                                   False, False, True, False, False, False, "Clients", False, Nothing, Nothing, Nothing, False, False)
#End Region

            ' This tab strip has exactly one tab, GridTab. The tab's own Name is passed so the
            ' strip refers to it by the same string.
            Me.Tabs = New TabStrip(New System.Collections.Generic.List(Of Tab)({Me.GridTab}), Me.GridTab.Name)
            ' This is the only use of the stored configuration.
            Me.Tabs.UseCustomKeyHandlers(Me._cfg)

        End Sub

        ''' <summary>
        ''' The structure holds only shared properties and is never instantiated. Every Fields
        ''' instance reassigns the same set, so the most recently built instance decides what these
        ''' properties hold for all instances.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property ActionByUID As GridColumn
            Public Shared Property ActionFilterID As GridColumn
            Public Shared Property ClientID As GridColumn
            Public Shared Property ContactLogID As GridColumn
            Public Shared Property IsClient As GridColumn
            Public Shared Property IsSupplier As GridColumn
            Public Shared Property SupplierID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property ContactName As GridColumn
            Public Shared Property ActionDate As GridColumn
            Public Shared Property ActionByUserInitials As GridColumn
            Public Shared Property ActionPriorityName As GridColumn
            Public Shared Property CompanyName As GridColumn
            Public Shared Property Subject As GridColumn
            Public Shared Property AddedByUserDisplayName As GridColumn
            Public Shared Property AddedDateTime As GridColumn
            Public Shared Property ContactLogStatusName As GridColumn

            ''' <summary>
            ''' The dropdown column is kept apart from the data columns. It has no field constant
            ''' behind it and is the only column given menu items.
            ''' </summary>
            Public Shared Property GridDropdownButton As GridColumn
        End Structure

        ''' <summary>
        ''' Assigned near the end of the constructor, after all Grid_Columns properties are set.
        ''' </summary>
        Public Property Grid As Grid Implements IFields.Grid

        ''' <summary>
        ''' The add buttons are not part of IFields. They are created with IsDataAction set to True
        ''' and the "Clients" security group.
        ''' </summary>
        Public Property AddContactLog_ClientButton As Buttons.Button
        Public Property AddContactLog_SupplierButton As Buttons.Button

        ''' <summary>
        ''' The required filter. The combos below it are optional. Each filter input has a matching
        ''' _Label property built right after it in the constructor.
        ''' </summary>
        Public Property ActionFilterIDFilterComboBox As ComboBox
        Public Property ActionFilterIDFilterComboBox_Label As Label

        Public Property ActionByUIDFilterComboBox As ComboBox
        Public Property ActionByUIDFilterComboBox_Label As Label

        Public Property ClientIDFilterComboBox As ComboBox
        Public Property ClientIDFilterComboBox_Label As Label

        Public Property SupplierIDFilterComboBox As ComboBox
        Public Property SupplierIDFilterComboBox_Label As Label

        Public Property SubjectFilterTextBox As NonMaskedTextBox
        Public Property SubjectFilterTextBox_Label As Label


        ''' <summary>
        ''' GridTab is not part of IFields and is reached only through the Tabs strip or this class.
        ''' It must be created before Tabs, which is built from it.
        ''' </summary>
        Public Property GridTab As Tab

    End Class

End Namespace
