' Builds, in a single constructor, every control a client-details screen uses: header labels, a
' three-tab strip, action buttons, the main-tab editors with their captions, and two grids for
' contacts and contact logs. Each control is created with its caption, size and input limits. It
' is then tagged through ControlPermissions with the "Clients" security group and a design-time
' permission of Editable, ReadOnly or Hidden. The grids are described by two nested column classes
' whose Shared properties the constructor fills before passing each class type to a Grid. The tab
' strip is created last because it takes the already-built tabs, and it then receives the stored
' configuration for its key handling.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Helpers
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition
Imports Silos = ZALRONOR.Common.DAL.Silos

Namespace Client.Details

    ''' <summary>
    ''' A container with no behaviour beyond its constructor. Every control is created once per
    ''' instance in New and kept for the object's lifetime, and most properties are exposed through
    ''' IFields.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' The configuration passed to the constructor. In this class it is read once, at the end
        ''' of New, when the finished tab strip is given it for custom key handling.
        ''' </summary>
        Private ReadOnly _cfg As RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Header labels for the title band. The title's caption is fixed in New, the subtitle is
        ''' created with no caption, and the user-info label is filled from the current user at
        ''' construction time.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Starts at the fixed value 797 rather than Nothing, unlike ClientID and MainAddressID.
        ''' Because the property is settable, a caller can still replace it after construction.
        ''' </summary>
        Public Property AppScreenID As Integer? = 797 Implements IFields.AppScreenID


        ''' <summary>
        ''' Assigned at the very end of New from MainTab, ContactTab and ContactLogTab, so it is
        ''' Nothing while the rest of the constructor runs.
        ''' </summary>
        Public Property Tabs As TabStrip Implements IFields.Tabs

        ''' <summary>
        ''' Each tab is given a Name that differs from its Caption. The Name "Main" is the one
        ''' repeated as a string when the TabStrip is built.
        ''' </summary>
        Public Property MainTab As Tab Implements IFields.MainTab
        Public Property ContactTab As Tab Implements IFields.ContactTab
        Public Property ContactLogTab As Tab Implements IFields.ContactLogTab

        ''' <summary>
        ''' Two Cancel/Save pairs are kept, one named for the Main tab and one for the Contact tab.
        ''' No pair is named for the log tab, which only has an add button and a filter.
        ''' </summary>
        Public Property MainCancelButton As Buttons.Button Implements IFields.MainCancelButton
        Public Property MainSaveButton As Buttons.Button Implements IFields.MainSaveButton
        Public Property ContactCancelButton As Buttons.Button Implements IFields.ContactCancelButton
        Public Property ContactSaveButton As Buttons.Button Implements IFields.ContactSaveButton
        ''' <summary>
        ''' Unlike the Cancel/Save pairs, these four buttons are all given a Name and IsDataAction
        ''' in New.
        ''' </summary>
        Public Property DeleteButton As Buttons.Button Implements IFields.DeleteButton
        Public Property Main_EditAddressButton As Buttons.Button Implements IFields.Main_EditAddressButton
        Public Property Contact_AddContactButton As Buttons.Button Implements IFields.Contact_AddContactButton
        Public Property ContactLog_AddContactLog_ClientButton As Buttons.Button Implements IFields.ContactLog_AddContactLog_ClientButton

        ''' <summary>
        ''' The contact filter for the log tab. It is the only combo marked IsFilter, and neither it
        ''' nor its label is given a security group.
        ''' </summary>
        Public Property ContactLog_ContactIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox Implements IFields.ContactLog_ContactIDFilterComboBox
        Public Property ContactLog_ContactIDFilterComboBox_Label As Label Implements IFields.ContactLog_ContactIDFilterComboBox_Label

        ''' <summary>
        ''' Record keys that are Nothing until a caller assigns them. Nothing in this class sets or
        ''' reads them after construction.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing Implements IFields.ClientID
        Public Property MainAddressID As Integer? = Nothing Implements IFields.MainAddressID

        ''' <summary>
        ''' Each editor from here down is paired with a caption label. New creates each pair
        ''' together, gives the editor both a SecurityGroup and a DesignPermissionType, and gives
        ''' the label only the SecurityGroup.
        ''' </summary>
        Public Property AccountManagerUIDComboBox_Label As Label Implements IFields.AccountManagerUIDComboBox_Label
        Public Property AccountManagerUIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox Implements IFields.AccountManagerUIDComboBox
        Public Property AccountRefTextBox_Label As Label Implements IFields.AccountRefTextBox_Label
        ''' <summary>
        ''' Every free-text editor uses the NonMaskedTextBox type, whether editable or ReadOnly; the
        ''' limits differ only through the properties set in New.
        ''' </summary>
        Public Property AccountRefTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements IFields.AccountRefTextBox
        Public Property ClientNameTextBox_Label As Label Implements IFields.ClientNameTextBox_Label
        Public Property ClientNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements IFields.ClientNameTextBox
        Public Property ClientShortNameTextBox_Label As Label Implements IFields.ClientShortNameTextBox_Label
        Public Property ClientShortNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements IFields.ClientShortNameTextBox
        Public Property ClientTypeIDComboBox_Label As Label Implements IFields.ClientTypeIDComboBox_Label
        Public Property ClientTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox Implements IFields.ClientTypeIDComboBox
        Public Property IsActiveCheckBox_Label As Label Implements IFields.IsActiveCheckBox_Label
        Public Property IsActiveCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox Implements IFields.IsActiveCheckBox
        Public Property KeyContactEmailTextBox_Label As Label Implements IFields.KeyContactEmailTextBox_Label
        Public Property KeyContactEmailTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements IFields.KeyContactEmailTextBox
        Public Property KeyContactNameTextBox_Label As Label Implements IFields.KeyContactNameTextBox_Label
        Public Property KeyContactNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements IFields.KeyContactNameTextBox
        Public Property KeyContactPhoneTextBox_Label As Label Implements IFields.KeyContactPhoneTextBox_Label
        Public Property KeyContactPhoneTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements IFields.KeyContactPhoneTextBox
        Public Property MainFaxTextBox_Label As Label Implements IFields.MainFaxTextBox_Label
        Public Property MainFaxTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements IFields.MainFaxTextBox
        Public Property MainPhoneTextBox_Label As Label Implements IFields.MainPhoneTextBox_Label
        Public Property MainPhoneTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements IFields.MainPhoneTextBox
        Public Property NotesTextBox_Label As Label Implements IFields.NotesTextBox_Label
        Public Property NotesTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements IFields.NotesTextBox
        Public Property VATNoTextBox_Label As Label Implements IFields.VATNoTextBox_Label
        Public Property VATNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements IFields.VATNoTextBox
        Public Property Address1TextBox_Label As Label Implements IFields.Address1TextBox_Label
        Public Property Address1TextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements IFields.Address1TextBox
        Public Property Address2TextBox_Label As Label
        Public Property Address2TextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements IFields.Address2TextBox
        Public Property Address3TextBox_Label As Label
        Public Property Address3TextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements IFields.Address3TextBox
        Public Property CountyTextBox_Label As Label Implements IFields.CountyTextBox_Label
        Public Property CountyTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements IFields.CountyTextBox
        Public Property PostcodeTextBox_Label As Label Implements IFields.PostcodeTextBox_Label
        Public Property PostcodeTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements IFields.PostcodeTextBox
        Public Property TownTextBox_Label As Label Implements IFields.TownTextBox_Label
        Public Property TownTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements IFields.TownTextBox

        ''' <summary>
        ''' Created in New from the nested column classes ContactGrid_Columns and
        ''' ContactLogGrid_Columns. Each grid is keyed by its own silo's ID field constant.
        ''' </summary>
        Public Property ContactGrid As Grid Implements IFields.ContactGrid
        Public Property ContactLogGrid As Grid Implements IFields.ContactLogGrid


        ''' <summary>
        ''' Builds every control in a fixed order: header, tabs with their buttons, filter, main-tab
        ''' editors, the contact grid, the log grid and finally the tab strip. Two orderings matter.
        ''' Each grid's Shared column properties are filled before the Grid receives their class
        ''' type. The three tabs are assigned before the TabStrip list is built, because the
        ''' collection initializer reads the properties at that moment and would otherwise store
        ''' Nothing.
        ''' </summary>
        Public Sub New(ByVal configuration As RalnoRo.WinForms.Base.Configuration)

            _cfg = configuration

            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Client Details"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}
            ' The user caption is concatenated once here, joining display name and role with " -
            ' "; a user shown as A with role B reads "A - B". The result is a new string, so later
            ' changes to the current user's name or role do not update the label.
            HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            ' The tab's Name, "Main", is repeated as a string argument when Tabs is built. Rename
            ' both together.
            MainTab = New Tab With {.Name = "Main", .Caption = "Client Details"}
            MainTab.ControlPermissions.SecurityGroup = "Clients"
            ' Cancel gets no IsDataAction and no security group, while Save is flagged
            ' IsDataAction and placed in "Clients". Both set DefaultTabStop to False. The leading
            ' ampersand in the captions follows the WinForms convention for marking the access-key
            ' letter.
            MainCancelButton = New Buttons.Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Clients"

            ' Same pattern as the Main tab: a permission-tagged tab with an ungrouped Cancel and a
            ' grouped, data-action Save.
            ContactTab = New Tab With {.Name = "Contact", .Caption = "Contacts"}
            ContactTab.ControlPermissions.SecurityGroup = "Clients"
            ContactCancelButton = New Buttons.Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            ContactSaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            ContactSaveButton.ControlPermissions.SecurityGroup = "Clients"

            ' The log tab is tagged like the others but gets no Save/Cancel pair. Its only
            ' controls in this class are the add button and the contact filter below.
            ContactLogTab = New Tab With {.Name = "ContactLog", .Caption = "Log"}
            ContactLogTab.ControlPermissions.SecurityGroup = "Clients"

            ' Delete, edit-address and the two add buttons all set Name, IsDataAction and the
            ' "Clients" group. Delete is 29 high like the tab-level buttons, and the other three
            ' are 23 high like the editors.
            DeleteButton = New Buttons.Button With {.Caption = "Delete Client", .Name = "Delete", .Height = 29, .IsDataAction = True}
            DeleteButton.ControlPermissions.SecurityGroup = "Clients"
            Main_EditAddressButton = New Buttons.Button With {.Caption = "Edit &Address", .Name = "EditAddress", .Height = 23, .IsDataAction = True}
            Main_EditAddressButton.ControlPermissions.SecurityGroup = "Clients"
            Contact_AddContactButton = New Buttons.Button With {.Caption = "&Add Contact", .Name = "AddContact", .Height = 23, .IsDataAction = True}
            Contact_AddContactButton.ControlPermissions.SecurityGroup = "Clients"
            ContactLog_AddContactLog_ClientButton = New Buttons.Button With {.Caption = "&Add Contact Log", .Name = "AddContactLog_Client", .Height = 23, .IsDataAction = True}
            ContactLog_AddContactLog_ClientButton.ControlPermissions.SecurityGroup = "Clients"

            ' Only DesignPermissionType is set on the filter and its label, leaving SecurityGroup
            ' at whatever the library defaults to. IsFilter is what marks this combo apart from
            ' AccountManagerUIDComboBox and ClientTypeIDComboBox.
            ContactLog_ContactIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ContactLog_ContactIDFilterComboBox", .IsFilter = True, .Height = 23}
            ContactLog_ContactIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            ContactLog_ContactIDFilterComboBox_Label = New Label With {.Caption = "Contact:"}
            ContactLog_ContactIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

            ' Every editor from here sets Name to its own property name, Height to 23, the
            ' "Clients" group and a design permission. Each MaxLength in this block sits on an
            ' editable text box. Notes is the one editable text box without a limit.
            AccountManagerUIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "AccountManagerUIDComboBox", .Height = 23}
            AccountManagerUIDComboBox.ControlPermissions.SecurityGroup = "Clients"
            AccountManagerUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            AccountManagerUIDComboBox_Label = New Label With {.Caption = "Account Manager:"}
            AccountManagerUIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' Capped at 15 characters, the same limit VATNoTextBox uses.
            AccountRefTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "AccountRefTextBox", .MaxLength = 15, .Height = 23}
            AccountRefTextBox.ControlPermissions.SecurityGroup = "Clients"
            AccountRefTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            AccountRefTextBox_Label = New Label With {.Caption = "Account Ref:"}
            AccountRefTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' IsRequired and the trailing asterisk in the caption go together. ClientName and
            ' ClientType are the only required editors and the only captions ending in "*", so
            ' change both when making a field required or optional.
            ClientNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ClientNameTextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
            ClientNameTextBox.ControlPermissions.SecurityGroup = "Clients"
            ClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            ClientNameTextBox_Label = New Label With {.Caption = "Client: *"}
            ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' Capped at 25 characters, matching the phone and fax boxes rather than the 100
            ' allowed for the full client name.
            ClientShortNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ClientShortNameTextBox", .MaxLength = 25, .Height = 23}
            ClientShortNameTextBox.ControlPermissions.SecurityGroup = "Clients"
            ClientShortNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            ClientShortNameTextBox_Label = New Label With {.Caption = "Short Name:"}
            ClientShortNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' Required like ClientNameTextBox, but as a combo it carries no MaxLength.
            ClientTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ClientTypeIDComboBox", .IsRequired = True, .Height = 23}
            ClientTypeIDComboBox.ControlPermissions.SecurityGroup = "Clients"
            ClientTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            ClientTypeIDComboBox_Label = New Label With {.Caption = "Client Type: *"}
            ClientTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' The question mark belongs to the label caption; the check box itself is created
            ' without a caption.
            IsActiveCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsActiveCheckBox", .Height = 23}
            IsActiveCheckBox.ControlPermissions.SecurityGroup = "Clients"
            IsActiveCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            IsActiveCheckBox_Label = New Label With {.Caption = "Active?:"}
            IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' The three key-contact boxes are ReadOnly at design level and set no MaxLength. This
            ' contrasts with the editable phone and fax boxes further down, which cap input at 25.
            KeyContactEmailTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "KeyContactEmailTextBox", .Height = 23}
            KeyContactEmailTextBox.ControlPermissions.SecurityGroup = "Clients"
            KeyContactEmailTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            KeyContactEmailTextBox_Label = New Label With {.Caption = "Key Contact Email:"}
            KeyContactEmailTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' Same ReadOnly pattern as the key-contact email box.
            KeyContactNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "KeyContactNameTextBox", .Height = 23}
            KeyContactNameTextBox.ControlPermissions.SecurityGroup = "Clients"
            KeyContactNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            KeyContactNameTextBox_Label = New Label With {.Caption = "Key Contact:"}
            KeyContactNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            KeyContactPhoneTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "KeyContactPhoneTextBox", .Height = 23}
            KeyContactPhoneTextBox.ControlPermissions.SecurityGroup = "Clients"
            KeyContactPhoneTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            KeyContactPhoneTextBox_Label = New Label With {.Caption = "Key Contact Phone:"}
            KeyContactPhoneTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' Fax and phone share a 25-character cap and are Editable, unlike the key-contact
            ' phone above.
            MainFaxTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "MainFaxTextBox", .MaxLength = 25, .Height = 23}
            MainFaxTextBox.ControlPermissions.SecurityGroup = "Clients"
            MainFaxTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            MainFaxTextBox_Label = New Label With {.Caption = "Main Fax:"}
            MainFaxTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            MainPhoneTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "MainPhoneTextBox", .MaxLength = 25, .Height = 23}
            MainPhoneTextBox.ControlPermissions.SecurityGroup = "Clients"
            MainPhoneTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            MainPhoneTextBox_Label = New Label With {.Caption = "Main Phone:"}
            MainPhoneTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' IsMultiLine is set while Height stays at 23, the same as the single-line boxes, and
            ' no MaxLength is given.
            NotesTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "NotesTextBox", .IsMultiLine = True, .Height = 23}
            NotesTextBox.ControlPermissions.SecurityGroup = "Clients"
            NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            NotesTextBox_Label = New Label With {.Caption = "Notes:"}
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' Capped at 15 characters like AccountRefTextBox.
            VATNoTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "VATNoTextBox", .MaxLength = 15, .Height = 23}
            VATNoTextBox.ControlPermissions.SecurityGroup = "Clients"
            VATNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            VATNoTextBox_Label = New Label With {.Caption = "VAT No:"}
            VATNoTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' The whole address block is ReadOnly at design level with no MaxLength. The first
            ' three lines get a single caption, "Main Address:", created here for line one only.
            Address1TextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "Address1TextBox", .Height = 23}
            Address1TextBox.ControlPermissions.SecurityGroup = "Clients"
            Address1TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            Address1TextBox_Label = New Label With {.Caption = "Main Address:"}
            Address1TextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' Second address line: no label is created for it in New.
            Address2TextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "Address2TextBox", .Height = 23}
            Address2TextBox.ControlPermissions.SecurityGroup = "Clients"
            Address2TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            Address3TextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "Address3TextBox", .Height = 23}
            Address3TextBox.ControlPermissions.SecurityGroup = "Clients"
            Address3TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' County, Postcode and Town follow the same ReadOnly pattern, each with its own label.
            CountyTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "CountyTextBox", .Height = 23}
            CountyTextBox.ControlPermissions.SecurityGroup = "Clients"
            CountyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            CountyTextBox_Label = New Label With {.Caption = "County:"}
            CountyTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            PostcodeTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "PostcodeTextBox", .Height = 23}
            PostcodeTextBox.ControlPermissions.SecurityGroup = "Clients"
            PostcodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            PostcodeTextBox_Label = New Label With {.Caption = "Postcode:"}
            PostcodeTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            TownTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "TownTextBox", .Height = 23}
            TownTextBox.ControlPermissions.SecurityGroup = "Clients"
            TownTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            TownTextBox_Label = New Label With {.Caption = "Town:"}
            TownTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' Six bookkeeping columns use literal names rather than silo field constants and are
            ' repeated in both grids. All are Text and Hidden, with Nothing as the caption.
            ContactGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only bookkeeping column with a value (21) in the fourth slot and the only one
            ' pinned Left, even though it is Hidden like the rest.
            ContactGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Contact record fields the grid carries but does not show. Each is Hidden with no
            ' caption. ID fields are Numeric, while IsActive and IsPurchaseOrderContact are
            ' CheckBox.
            ContactGrid_Columns.AddressID = New GridColumn(Silos.Contact.Fields.ADDRESSID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.ClientID = New GridColumn(Silos.Contact.Fields.CLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.ContactID = New GridColumn(Silos.Contact.Fields.CONTACTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.FaxNo = New GridColumn(Silos.Contact.Fields.FAXNO, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.FirstName = New GridColumn(Silos.Contact.Fields.FIRSTNAME, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.HomePhone = New GridColumn(Silos.Contact.Fields.HOMEPHONE, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.IsActive = New GridColumn(Silos.Contact.Fields.ISACTIVE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.IsPurchaseOrderContact = New GridColumn(Silos.Contact.Fields.ISPURCHASEORDERCONTACT, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.LastName = New GridColumn(Silos.Contact.Fields.LASTNAME, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.Notes = New GridColumn(Silos.Contact.Fields.NOTES, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.SupplierID = New GridColumn(Silos.Contact.Fields.SUPPLIERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.TitleID = New GridColumn(Silos.Contact.Fields.TITLEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' First visible column, ReadOnly and pinned Left together with the separator after it.
            ' Under the Telerik pinning model these two stay at the left edge while the unpinned
            ' columns scroll horizontally. Like the other display columns it passes a number in
            ' the eleventh slot (101) and "Clients" in the fourteenth.
            ContactGrid_Columns.ContactShortName = New GridColumn(Silos.Contact.Fields.CONTACTSHORTNAME, ColumnType.Text, "Contact", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 101, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Separator columns use literal names, 5 in the fourth slot and no caption. This one
            ' closes the left-pinned group.
            ContactGrid_Columns.PostSeparator22439 = New GridColumn("PostSeparator22439", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unpinned ReadOnly display columns run from here to ShortAddress. Each passes a value
            ' in the eleventh slot: 50 for Position, Department and both phones, 100 for email and
            ' 152 for the address.
            ContactGrid_Columns.Position = New GridColumn(Silos.Contact.Fields.POSITION, ColumnType.Text, "Position", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.Department = New GridColumn(Silos.Contact.Fields.DEPARTMENT, ColumnType.Text, "Department", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.OfficePhone = New GridColumn(Silos.Contact.Fields.OFFICEPHONE, ColumnType.Text, "Office Phone", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.MobilePhone = New GridColumn(Silos.Contact.Fields.MOBILEPHONE, ColumnType.Text, "Mobile Phone", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.EmailAddress = New GridColumn(Silos.Contact.Fields.EMAILADDRESS, ColumnType.Text, "Email Address", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.ShortAddress = New GridColumn(Silos.Contact.Fields.SHORTADDRESS, ColumnType.Text, "Address", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 152, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Opens the right-pinned group. With IsKeyContact and the edit button pinned Right
            ' after it, the grid's right edge shows the separator, the key-contact check box and
            ' the button.
            ContactGrid_Columns.PreSeparator22436 = New GridColumn("PreSeparator22436", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only Editable data column in the contact grid. vbCrLf splits the header into
            ' "Key" and "Contact?" on two lines, and the cell content is centred while most other
            ' columns are left-aligned.
            ContactGrid_Columns.IsKeyContact = New GridColumn(Silos.Contact.Fields.ISKEYCONTACT, ColumnType.CheckBox, "Key" & vbCrLf & "Contact?", 60, PinnedColumnPosition.Right, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The column name joins the grid name and the button name in upper case. Its ">>"
            ' caption is the button text, and button columns are the only ones that pass True in
            ' the seventh slot.
            ContactGrid_Columns.EditContactButton = New GridColumn("CONTACTGRID_EDITCONTACTBUTTON", ColumnType.Button, ">>", 28, PinnedColumnPosition.Right, PermissionType.Editable, True, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Receives the column class as a Type and the contact ID field constant as its key.
            ' The Shared column properties above are already filled when this runs, so the type
            ' passed here exposes every column. The grid is Editable overall and belongs to
            ' "Clients".
            ContactGrid = New Grid("ContactGrid", GetType(ContactGrid_Columns), Silos.Contact.Fields.CONTACTID, PermissionType.Editable, False, False, False, False, True, False, "Clients", False, Nothing, Nothing, Nothing, False, False)

            ' The same six bookkeeping columns are assigned again, this time to the log grid's own
            ' class. As a result, the two grids hold separate GridColumn objects.
            ContactLogGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden keys for the log record, including TrafficLightID, which has no visible
            ' counterpart.
            ContactLogGrid_Columns.ClientID = New GridColumn(Silos.ContactLog.Fields.CLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.ContactID = New GridColumn(Silos.ContactLog.Fields.CONTACTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.ContactLogID = New GridColumn(Silos.ContactLog.Fields.CONTACTLOGID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.TrafficLightID = New GridColumn(Silos.ContactLog.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Dates are Text columns with format strings in the twenty-third and twenty-fourth
            ' slots, the same string in both. "dd MMM yyyy HH:mm" renders a two-digit day,
            ' abbreviated month name, four-digit year and 24-hour time. They are centred, with 140
            ' in the fourth slot.
            ContactLogGrid_Columns.AddedDateTime = New GridColumn(Silos.ContactLog.Fields.ADDEDDATETIME, ColumnType.Text, "Logged Date", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
            ' vbCrLf gives a two-line header. This column passes 4 in the eleventh slot, where the
            ' date columns pass Nothing and use the fourth slot instead.
            ContactLogGrid_Columns.AddedByUserInitials = New GridColumn(Silos.ContactLog.Fields.ADDEDBYUSERINITIALS, ColumnType.Text, "Logged" & vbCrLf & "By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 4, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Subject is given 50 in the eleventh slot, the same as the contact grid's text
            ' columns.
            ContactLogGrid_Columns.Subject = New GridColumn(Silos.ContactLog.Fields.SUBJECT, ColumnType.Text, "Subject", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Uses the date-only format "dd MMM yyyy" and 90 in the fourth slot, against 140 for
            ' the two date-time columns, which also carry a time.
            ContactLogGrid_Columns.ActionDate = New GridColumn(Silos.ContactLog.Fields.ACTIONDATE, ColumnType.Text, "Action Due", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' Same two-line header and value of 4 as the logged-by initials column.
            ContactLogGrid_Columns.ActionByUserInitials = New GridColumn(Silos.ContactLog.Fields.ACTIONBYUSERINITIALS, ColumnType.Text, "Action" & vbCrLf & "By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 4, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Priority passes 15 and status, further down, passes 9 in the eleventh slot.
            ContactLogGrid_Columns.ActionPriorityName = New GridColumn(Silos.ContactLog.Fields.ACTIONPRIORITYNAME, ColumnType.Text, "Priority", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.CompletedDateTime = New GridColumn(Silos.ContactLog.Fields.COMPLETEDDATETIME, ColumnType.Text, "Completed Date", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
            ' Passes 101 in the eleventh slot, the same value the contact grid gives
            ' ContactShortName.
            ContactLogGrid_Columns.ContactName = New GridColumn(Silos.ContactLog.Fields.CONTACTNAME, ColumnType.Text, "Contact", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 101, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.ContactLogStatusName = New GridColumn(Silos.ContactLog.Fields.CONTACTLOGSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 9, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only Editable column in the log grid and the only one pinned, so the button
            ' stays at the right edge while every data column is ReadOnly and unpinned.
            ContactLogGrid_Columns.EditContactLog_ClientButton = New GridColumn("CONTACTLOGGRID_EDITCONTACTLOG_CLIENTBUTTON", ColumnType.Button, ">>", 28, PinnedColumnPosition.Right, PermissionType.Editable, True, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Differs from ContactGrid in name, column type and key field, and in two Boolean
            ' flags. Here the third flag after the permission is True and the fifth is False; the
            ' contact grid has the opposite.
            ContactLogGrid = New Grid("ContactLogGrid", GetType(ContactLogGrid_Columns), Silos.ContactLog.Fields.CONTACTLOGID, PermissionType.Editable, False, False, True, False, False, False, "Clients", False, Nothing, Nothing, Nothing, False, False)

            ' Tabs are listed in the order Main, Contact, ContactLog. The string "Main" matches
            ' MainTab.Name. All three tab properties must already be assigned, since the list is
            ' filled from them here.
            Tabs = New TabStrip(New List(Of Tab) From {MainTab, ContactTab, ContactLogTab}, "Main")
            ' Needs Tabs to exist, so it stays after the TabStrip is created. This is the only use
            ' of _cfg in the class.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        ''' <summary>
        ''' Column catalogue for ContactGrid, one Shared GridColumn per property, all assigned in
        ''' Fields.New. Because the properties are Shared, they are Nothing until the first Fields
        ''' is built, and constructing another Fields replaces the column objects seen through this
        ''' type by every instance.
        ''' </summary>
        Friend Class ContactGrid_Columns

            ''' <summary>
            ''' Bookkeeping columns, repeated under the same names in ContactLogGrid_Columns.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' Hidden record fields first; from ContactShortName on, the visible layout follows in
            ''' the same order the constructor assigns it.
            ''' </summary>
            Public Shared Property AddressID As GridColumn
            Public Shared Property ClientID As GridColumn
            Public Shared Property ContactID As GridColumn
            Public Shared Property FaxNo As GridColumn
            Public Shared Property FirstName As GridColumn
            Public Shared Property HomePhone As GridColumn
            Public Shared Property IsActive As GridColumn
            Public Shared Property IsPurchaseOrderContact As GridColumn
            Public Shared Property LastName As GridColumn
            Public Shared Property Notes As GridColumn
            Public Shared Property SupplierID As GridColumn
            Public Shared Property TitleID As GridColumn

            ''' <summary>
            ''' The left-pinned name and separator, the unpinned display columns, then the
            ''' right-pinned separator, key-contact check box and edit button.
            ''' </summary>
            Public Shared Property ContactShortName As GridColumn
            Public Shared Property PostSeparator22439 As GridColumn
            Public Shared Property Position As GridColumn
            Public Shared Property Department As GridColumn
            Public Shared Property OfficePhone As GridColumn
            Public Shared Property MobilePhone As GridColumn
            Public Shared Property EmailAddress As GridColumn
            Public Shared Property ShortAddress As GridColumn
            Public Shared Property PreSeparator22436 As GridColumn
            Public Shared Property IsKeyContact As GridColumn
            Public Shared Property EditContactButton As GridColumn

        End Class

        ''' <summary>
        ''' Column catalogue for ContactLogGrid, with the same Shared lifetime as
        ''' ContactGrid_Columns. It has no separator columns and a single button column.
        ''' </summary>
        Friend Class ContactLogGrid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' Hidden keys, each Numeric with no caption.
            ''' </summary>
            Public Shared Property ClientID As GridColumn
            Public Shared Property ContactID As GridColumn
            Public Shared Property ContactLogID As GridColumn
            Public Shared Property TrafficLightID As GridColumn

            ''' <summary>
            ''' Visible ReadOnly columns in the order the constructor assigns them.
            ''' </summary>
            Public Shared Property AddedDateTime As GridColumn
            Public Shared Property AddedByUserInitials As GridColumn
            Public Shared Property Subject As GridColumn
            Public Shared Property ActionDate As GridColumn
            Public Shared Property ActionByUserInitials As GridColumn
            Public Shared Property ActionPriorityName As GridColumn
            Public Shared Property CompletedDateTime As GridColumn
            Public Shared Property ContactName As GridColumn
            Public Shared Property ContactLogStatusName As GridColumn

            ''' <summary>
            ''' The right-pinned edit button, the log grid's only Editable column.
            ''' </summary>
            Public Shared Property EditContactLog_ClientButton As GridColumn

        End Class

    End Class

End Namespace
