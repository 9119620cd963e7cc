' Builds the controls and grid column definitions for the supplier details screen and exposes them
' as properties, so other code can lay them out and bind data to them. The constructor holds all
' the logic. It creates the header labels, then three tabs with a save and cancel pair for each.
' Next come the supplier, key contact and address inputs, and then two grids whose columns live in
' shared properties of nested structures. Permissions are attached to each control as it is built,
' mostly under the Suppliers security group and a few under Clients. The tab strip is built last,
' once all three tabs exist, and it is the only place the stored configuration is used.
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Settings

Namespace Supplier.Details

''' <summary>
''' Holds the screen's controls as settable properties. Only the three header labels are bound to
''' IFields members, so code that sees this object through that interface reaches the header and
''' nothing else. Everything else is reached through this class directly.
''' </summary>
Public Class Fields
    Implements IFields

#Region " Configuration "

    ''' <summary>
    ''' Read-only and assigned once in the constructor, so the configuration passed at construction
    ''' is the one the tab strip's key handlers receive at the end of the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region


#Region " HeaderPanel "

    ''' <summary>
    ''' Title, subtitle and user info labels for the header panel. All three are created first in
    ''' the constructor, before any tab or input.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

    ''' <summary>
    ''' Starts at 2262 rather than Nothing. Because it is a nullable, settable property, a caller
    ''' can replace or clear it after construction without touching the constructor.
    ''' </summary>
    Public Property AppScreenID As Integer? = 2262


#Region " Tabs "

    ''' <summary>
    ''' Stays Nothing until the last lines of the constructor run. It is built from MainTab,
    ''' ContactTab and ContactLogTab in that order, so any code reading it during construction would
    ''' see Nothing.
    ''' </summary>
    Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
    Public Property MainTab As Tab
    Public Property ContactTab As Tab
    ''' <summary>
    ''' Each of the three tabs gets a Name used as an identifier and a separate Caption shown to the
    ''' user. The Name of MainTab is also what the tab strip is told to start on.
    ''' </summary>
    Public Property ContactLogTab As Tab

    ''' <summary>
    ''' The Main and Contact tabs each get their own Save and Cancel pair. Only the Save buttons are
    ''' marked IsDataAction and given the Suppliers security group; the Cancel buttons get neither.
    ''' </summary>
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property ContactSaveButton As Button
    Public Property ContactCancelButton As Button

#End Region

#Region " Main Screen "

    ''' <summary>
    ''' Named Delete in the constructor, so code that looks the button up by name must use that
    ''' string rather than the property name.
    ''' </summary>
    Public Property DeleteButton As Button

    ''' <summary>
    ''' The edit address, add contact and add contact log buttons are put under the Clients security
    ''' group, not Suppliers. Their access therefore follows the Clients group setting, not the one
    ''' the rest of this screen uses.
    ''' </summary>
    Public Property Main_EditAddressButton As Button
    Public Property Contact_AddContactButton As Button
    Public Property ContactLog_AddContactLog_SupplierButton As Button
    ''' <summary>
    ''' Marked as a filter and given only an Optional design permission with no security group,
    ''' unlike the data-entry inputs on the main tab.
    ''' </summary>
    Public Property ContactLog_ContactIDFilterComboBox As ComboBox
    Public Property ContactLog_ContactIDFilterComboBox_Label As Label

    ''' <summary>
    ''' Both are explicitly Nothing at start, and the constructor never assigns them. They hold no
    ''' supplier or address until a caller sets them.
    ''' </summary>
    Public Property MainAddressID As Integer? = Nothing
    Public Property SupplierID As Integer? = Nothing


    ''' <summary>
    ''' From here, each input is declared as a pair: a label property followed by its control
    ''' property. The constructor fills both halves of a pair together.
    ''' </summary>
    Public Property IsActiveCheckBox_Label As Label
    Public Property IsActiveCheckBox As CheckBox


    ''' <summary>
    ''' The three key contact boxes are created with Viewable design permission, the same as the
    ''' address boxes. The other supplier inputs use Optional.
    ''' </summary>
    Public Property KeyContactEmailTextBox_Label As Label
    Public Property KeyContactEmailTextBox As NonMaskedTextBox

    Public Property KeyContactNameTextBox_Label As Label
    Public Property KeyContactNameTextBox As NonMaskedTextBox

    Public Property KeyContactPhoneTextBox_Label As Label
    Public Property KeyContactPhoneTextBox As NonMaskedTextBox

    Public Property MainFaxTextBox_Label As Label
    Public Property MainFaxTextBox As NonMaskedTextBox

    Public Property MainPhoneTextBox_Label As Label
    Public Property MainPhoneTextBox As NonMaskedTextBox

    Public Property NotesTextBox_Label As Label
    Public Property NotesTextBox As NonMaskedTextBox

    Public Property SageAccountRefTextBox_Label As Label
    Public Property SageAccountRefTextBox As NonMaskedTextBox

    ''' <summary>
    ''' One of only two inputs the constructor marks IsRequired. Its label caption carries a
    ''' trailing asterisk to show that.
    ''' </summary>
    Public Property SupplierNameTextBox_Label As Label
    Public Property SupplierNameTextBox As NonMaskedTextBox

    ''' <summary>
    ''' The other required input. It is a ComboBox, so whatever fills its list has to run before a
    ''' value can be chosen.
    ''' </summary>
    Public Property SupplierTypeIDComboBox_Label As Label
    Public Property SupplierTypeIDComboBox As ComboBox

    Public Property VATNoTextBox_Label As Label
    Public Property VATNoTextBox As NonMaskedTextBox


    ''' <summary>
    ''' The six address boxes are all Viewable and have no MaxLength set. Only Address1, County,
    ''' Postcode and Town get label objects in the constructor.
    ''' </summary>
    Public Property Address1TextBox_Label As Label
    Public Property Address1TextBox As NonMaskedTextBox

    Public Property Address2TextBox_Label As Label
    Public Property Address2TextBox As NonMaskedTextBox

    Public Property Address3TextBox_Label As Label
    Public Property Address3TextBox As NonMaskedTextBox

    Public Property CountyTextBox_Label As Label
    Public Property CountyTextBox As NonMaskedTextBox

    Public Property PostcodeTextBox_Label As Label
    Public Property PostcodeTextBox As NonMaskedTextBox

    Public Property TownTextBox_Label As Label
    Public Property TownTextBox As NonMaskedTextBox


#Region "Contact Grid"

    ''' <summary>
    ''' Built in the constructor only after every ContactGrid_Columns property has been assigned.
    ''' The grid receives the structure's type, not the column objects.
    ''' </summary>
    Public Property ContactGrid As Grid

    ''' <summary>
    ''' Serves only as a holder of Shared GridColumn properties. Because they are Shared,
    ''' constructing another Fields reassigns these columns for every instance in the process, not
    ''' just the new one.
    ''' </summary>
    Friend Structure ContactGrid_Columns

        ''' <summary>
        ''' These six housekeeping columns are named with literal strings, not data-layer constants,
        ''' and are all created Hidden.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn

        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' Hidden key and link columns whose names come from the Contact data-layer field
        ''' constants. ContactID is also the key field name passed to the grid.
        ''' </summary>
        Public Shared Property AddressID As GridColumn
        Public Shared Property ClientID As GridColumn

        Public Shared Property ContactID As GridColumn
        Public Shared Property FaxNo As GridColumn
        Public Shared Property FirstName As GridColumn
        Public Shared Property HomePhone As GridColumn
        Public Shared Property IsActive As GridColumn

        Public Shared Property LastName As GridColumn
        Public Shared Property Notes As GridColumn
        Public Shared Property SupplierID As GridColumn
        Public Shared Property TitleID As GridColumn


        ''' <summary>
        ''' The columns a user sees. Each gets a caption, Viewable permission and the Suppliers
        ''' group in the constructor.
        ''' </summary>
        Public Shared Property ContactShortName As GridColumn
        Public Shared Property Position As GridColumn
        Public Shared Property Department As GridColumn
        Public Shared Property OfficePhone As GridColumn
        Public Shared Property MobilePhone As GridColumn
        Public Shared Property EmailAddress As GridColumn
        Public Shared Property ShortAddress As GridColumn

        ''' <summary>
        ''' Check-box flag columns that are created with Optional rather than Viewable permission,
        ''' unlike the text columns above them.
        ''' </summary>
        Public Shared Property IsKeyContact As GridColumn
        Public Shared Property IsPurchaseOrderContact As GridColumn

        ''' <summary>
        ''' The only button column in this structure. It is pinned to the right and shows &gt;&gt;
        ''' as its caption.
        ''' </summary>
        Public Shared Property EditContactButton As GridColumn


    End Structure

#End Region

#Region "Contact Log Grid"

    ''' <summary>
    ''' Built after all ContactLogGrid_Columns properties are assigned, and from the structure's
    ''' type, like ContactGrid.
    ''' </summary>
    Public Property ContactLogGrid As Grid

    ''' <summary>
    ''' Another holder of Shared GridColumn properties, with the same process-wide sharing as
    ''' ContactGrid_Columns. Its housekeeping columns are separate objects from the contact grid's,
    ''' even though they have the same names.
    ''' </summary>
    Friend Structure ContactLogGrid_Columns

        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn

        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' Hidden id columns taken from the ContactLog field constants. ContactLogID is the key
        ''' field name handed to the log grid.
        ''' </summary>
        Public Shared Property ContactID As GridColumn
        Public Shared Property ContactLogID As GridColumn
        Public Shared Property SupplierID As GridColumn
        Public Shared Property TrafficLightID As GridColumn

        ''' <summary>
        ''' The three date-style columns pass format strings to the GridColumn constructor, while
        ''' the other visible columns leave those positions Nothing.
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
        ''' A right-pinned &gt;&gt; button column under the Clients group, matching the contact
        ''' grid's edit column.
        ''' </summary>
        Public Shared Property EditContactLog_SupplierButton As GridColumn

    End Structure

#End Region

#End Region


#Region " Constructor "

    ''' <summary>
    ''' Creates everything in a fixed order: header, then tabs and their buttons, then screen
    ''' inputs, then the contact grid columns and grid, then the log grid columns and grid, and
    ''' finally the tab strip. Two orderings matter. Each grid must follow its column assignments,
    ''' and the tab strip must follow the three tabs, or it would receive Nothing entries. The
    ''' configuration is not checked here.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        Me._cfg = configuration


        ' Fonts come from StyleHelper.GetFont at sizes 14, 12 and 8.25 for the title, subtitle and
        ' user info. The trailing ! makes each size a Single literal, and both Boolean arguments
        ' are False each time.
        Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
                                    .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0!, False, False),
                                    .ForeColor = System.Drawing.Color.White,
                                    .Caption = "Supplier Details"
                                    }

        ' The subtitle gets a font and a yellow colour, but this constructor gives it no caption.
        Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
                                    .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0!, False, False),
                                    .ForeColor = System.Drawing.Color.Yellow
                                    }
        ' The caption is read once from WFSV.CurrentUser at construction, joining DisplayName and
        ' UserRole with " - ", so A and B give "A - B". A later change of user does not update it.
        ' CurrentUser must already be set, because reading DisplayName from Nothing throws
        ' NullReferenceException.
        Me.HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
                                     .Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
                                     .AutoSize = False,
                                     .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25!, False, False),
                                     .ForeColor = System.Drawing.Color.White,
                                     .TextAlignment = System.Drawing.ContentAlignment.TopRight
                                     }


        ' The name "Main" must stay equal to the string passed to TabStrip at the end. Renaming
        ' this tab means changing both places.
        Me.MainTab = New Tab() With {
                    .Name = "Main",
                    .Caption = "Main Details"
                    }
        ' Each of the three tabs is placed in the Suppliers security group.
        Me.MainTab.ControlPermissions.SecurityGroup = "Suppliers"


        'Main Cancel
        Me.MainCancelButton = New Button() With {
                    .Caption = "&Cancel"
                    }
        ' Buttons that belong to a tab are 29 high. The buttons and inputs inside the screen use
        ' 23, apart from the Delete button, which is also 29.
        Me.MainCancelButton.Height = 29
        ' DefaultTabStop is switched off on all four save and cancel buttons and left untouched on
        ' every other control.
        Me.MainCancelButton.DefaultTabStop = False

        ' IsDataAction is set on the Save buttons and on the Delete, edit address and add buttons,
        ' but not on either Cancel button.
        Me.MainSaveButton = New Button() With {
                    .IsDataAction = True,
                    .Caption = "&Save"
                    }

        'Main Save
        Me.MainSaveButton.Height = 29
        Me.MainSaveButton.DefaultTabStop = False
        ' Within each save and cancel pair, only the Save button receives a security group.
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "Suppliers"


        Me.ContactTab = New Tab() With {
            .Name = "Contact",
            .Caption = "Contacts"
            }
        ' The contact tab uses the same group as the main tab.
        Me.ContactTab.ControlPermissions.SecurityGroup = "Suppliers"


        'Contact Cancel
        Me.ContactCancelButton = New Button() With {
                    .Caption = "&Cancel"
                    }
        Me.ContactCancelButton.Height = 29
        Me.ContactCancelButton.DefaultTabStop = False

        ' Built like MainSaveButton: a data action, height 29, no default tab stop and the
        ' Suppliers group.
        Me.ContactSaveButton = New Button() With {
                    .IsDataAction = True,
                    .Caption = "&Save"
                    }

        'Contact Save
        Me.ContactSaveButton.Height = 29
        Me.ContactSaveButton.DefaultTabStop = False
        Me.ContactSaveButton.ControlPermissions.SecurityGroup = "Suppliers"


        Me.ContactLogTab = New Tab() With {
                    .Name = "ContactLog",
                    .Caption = "Log"
                    }
        ' All three tabs share the Suppliers group, so the tab-level settings are uniform across
        ' them.
        Me.ContactLogTab.ControlPermissions.SecurityGroup = "Suppliers"


#Region " Main Screen "

        ' A data action named Delete, with the Suppliers group and the taller 29 height. Unlike
        ' the tab buttons, it keeps its default tab stop.
        Me.DeleteButton = New Button() With {
                    .Caption = "Delete Supplier",
                    .Name = "Delete",
                    .IsDataAction = True
                    }
        Me.DeleteButton.Height = 29

        Me.DeleteButton.ControlPermissions.SecurityGroup = "Suppliers"

        ' A data action under the Clients group, named EditAddress. The ampersand in the caption
        ' precedes the letter A.
        Me.Main_EditAddressButton = New Button() With {
                    .Caption = "Edit &Address",
                    .Name = "EditAddress",
                    .IsDataAction = True
                    }
        Me.Main_EditAddressButton.Height = 23
        Me.Main_EditAddressButton.ControlPermissions.SecurityGroup = "Clients"

        ' Also under Clients. Its caption marks A the same way as the edit address and add contact
        ' log captions.
        Me.Contact_AddContactButton = New Button() With {
                    .Caption = "&Add Contact",
                    .Name = "AddContact",
                    .IsDataAction = True
                    }
        Me.Contact_AddContactButton.Height = 23
        Me.Contact_AddContactButton.ControlPermissions.SecurityGroup = "Clients"

        ' Named AddContactLog_Supplier, with the Clients group, like the other add buttons.
        Me.ContactLog_AddContactLog_SupplierButton = New Button() With {
                    .Caption = "&Add Contact Log",
                    .Name = "AddContactLog_Supplier",
                    .IsDataAction = True
                    }
        Me.ContactLog_AddContactLog_SupplierButton.Height = 23
        Me.ContactLog_AddContactLog_SupplierButton.ControlPermissions.SecurityGroup = "Clients"

        ' The filter combo box and its label both get Optional design permission. Neither is
        ' assigned a security group.
        Me.ContactLog_ContactIDFilterComboBox = New ComboBox() With {.Name = "ContactLog_ContactIDFilterComboBox"}
        Me.ContactLog_ContactIDFilterComboBox.IsFilter = True
        Me.ContactLog_ContactIDFilterComboBox.Height = 23
        Me.ContactLog_ContactIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional

        Me.ContactLog_ContactIDFilterComboBox_Label = New Label() With {.Caption = "Contact:"}
        Me.ContactLog_ContactIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional

        ' Each input from here follows the same steps: create it with a Name equal to its property
        ' name, set height 23, add the Suppliers group and a DesignPermissionType, then build a
        ' label with a caption and the same group.
        Me.IsActiveCheckBox = New CheckBox() With {.Name = "IsActiveCheckBox"}
        Me.IsActiveCheckBox.Height = 23
        Me.IsActiveCheckBox.ControlPermissions.SecurityGroup = "Suppliers"
        Me.IsActiveCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional

        Me.IsActiveCheckBox_Label = New Label() With {.Caption = "Active?:"}
        Me.IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Suppliers"


        ' The key contact boxes have no MaxLength, unlike the main phone, fax, account reference,
        ' VAT and name boxes further down.
        Me.KeyContactEmailTextBox = New NonMaskedTextBox() With {.Name = "KeyContactEmailTextBox"}
        Me.KeyContactEmailTextBox.Height = 23
        Me.KeyContactEmailTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        Me.KeyContactEmailTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Viewable
        Me.KeyContactEmailTextBox_Label = New Label() With {.Caption = "Key Contact Email:"}
        Me.KeyContactEmailTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"


        Me.KeyContactNameTextBox = New NonMaskedTextBox() With {.Name = "KeyContactNameTextBox"}
        Me.KeyContactNameTextBox.Height = 23
        Me.KeyContactNameTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        Me.KeyContactNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Viewable
        Me.KeyContactNameTextBox_Label = New Label() With {.Caption = "Key Contact:"}
        Me.KeyContactNameTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

        Me.KeyContactPhoneTextBox = New NonMaskedTextBox() With {.Name = "KeyContactPhoneTextBox"}
        Me.KeyContactPhoneTextBox.Height = 23
        Me.KeyContactPhoneTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        Me.KeyContactPhoneTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Viewable
        Me.KeyContactPhoneTextBox_Label = New Label() With {.Caption = "Key Contact Phone:"}
        Me.KeyContactPhoneTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"


        ' MaxLength limits are 25 for the main fax and phone, 15 for the account reference and VAT
        ' number, and 100 for the supplier name. Other text boxes here set none.
        Me.MainFaxTextBox = New NonMaskedTextBox() With {.Name = "MainFaxTextBox", .MaxLength = 25}
        Me.MainFaxTextBox.Height = 23
        Me.MainFaxTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        Me.MainFaxTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
        Me.MainFaxTextBox_Label = New Label() With {.Caption = "Main Fax:"}
        Me.MainFaxTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"


        Me.MainPhoneTextBox = New NonMaskedTextBox() With {.Name = "MainPhoneTextBox", .MaxLength = 25}
        Me.MainPhoneTextBox.Height = 23
        Me.MainPhoneTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        Me.MainPhoneTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
        Me.MainPhoneTextBox_Label = New Label() With {.Caption = "Main Phone:"}
        Me.MainPhoneTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"


        ' Set to IsMultiLine while still given the same height of 23 as the single-line boxes.
        Me.NotesTextBox = New NonMaskedTextBox() With {.Name = "NotesTextBox", .IsMultiLine = True}
        Me.NotesTextBox.Height = 23
        Me.NotesTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        Me.NotesTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
        Me.NotesTextBox_Label = New Label() With {.Caption = "Notes:"}
        Me.NotesTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"


        Me.SageAccountRefTextBox = New NonMaskedTextBox() With {.Name = "SageAccountRefTextBox", .MaxLength = 15}
        Me.SageAccountRefTextBox.Height = 23
        Me.SageAccountRefTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        Me.SageAccountRefTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
        Me.SageAccountRefTextBox_Label = New Label() With {.Caption = "Sage Account Code:"}
        Me.SageAccountRefTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"


        ' The only two inputs marked IsRequired are this box and SupplierTypeIDComboBox, and their
        ' labels alone end in " *". When changing which fields are required, keep the flag and the
        ' caption in step.
        Me.SupplierNameTextBox = New NonMaskedTextBox() With {.Name = "SupplierNameTextBox", .IsRequired = True, .MaxLength = 100}
        Me.SupplierNameTextBox.Height = 23
        Me.SupplierNameTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        Me.SupplierNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
        Me.SupplierNameTextBox_Label = New Label() With {.Caption = "Supplier: *"}
        Me.SupplierNameTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"


        ' The required combo box has no MaxLength, and its permission settings match the other
        ' main-tab inputs.
        Me.SupplierTypeIDComboBox = New ComboBox() With {.Name = "SupplierTypeIDComboBox", .IsRequired = True}
        Me.SupplierTypeIDComboBox.Height = 23
        Me.SupplierTypeIDComboBox.ControlPermissions.SecurityGroup = "Suppliers"
        Me.SupplierTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
        Me.SupplierTypeIDComboBox_Label = New Label() With {.Caption = "Supplier Type: *"}
        Me.SupplierTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Suppliers"


        Me.VATNoTextBox = New NonMaskedTextBox() With {.Name = "VATNoTextBox", .MaxLength = 15}
        Me.VATNoTextBox.Height = 23
        Me.VATNoTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        Me.VATNoTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
        Me.VATNoTextBox_Label = New Label() With {.Caption = "VAT No:"}
        Me.VATNoTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

        ' The first address box carries the label "Main Address:". The next two address boxes are
        ' created without any label object.
        Me.Address1TextBox = New NonMaskedTextBox() With {.Name = "Address1TextBox"}
        Me.Address1TextBox.Height = 23
        Me.Address1TextBox.ControlPermissions.SecurityGroup = "Suppliers"
        Me.Address1TextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Viewable
        Me.Address1TextBox_Label = New Label() With {.Caption = "Main Address:"}
        Me.Address1TextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"


        Me.Address2TextBox = New NonMaskedTextBox() With {.Name = "Address2TextBox"}
        Me.Address2TextBox.Height = 23
        Me.Address2TextBox.ControlPermissions.SecurityGroup = "Suppliers"
        Me.Address2TextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Viewable


        Me.Address3TextBox = New NonMaskedTextBox() With {.Name = "Address3TextBox"}
        Me.Address3TextBox.Height = 23
        Me.Address3TextBox.ControlPermissions.SecurityGroup = "Suppliers"
        Me.Address3TextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Viewable


        ' County, Postcode and Town follow the Address1 pattern, with Viewable permission and
        ' their own labels.
        Me.CountyTextBox = New NonMaskedTextBox() With {.Name = "CountyTextBox"}
        Me.CountyTextBox.Height = 23
        Me.CountyTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        Me.CountyTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Viewable
        Me.CountyTextBox_Label = New Label() With {.Caption = "County:"}
        Me.CountyTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"


        Me.PostcodeTextBox = New NonMaskedTextBox() With {.Name = "PostcodeTextBox"}
        Me.PostcodeTextBox.Height = 23
        Me.PostcodeTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        Me.PostcodeTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Viewable
        Me.PostcodeTextBox_Label = New Label() With {.Caption = "Postcode:"}
        Me.PostcodeTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"


        Me.TownTextBox = New NonMaskedTextBox() With {.Name = "TownTextBox"}
        Me.TownTextBox.Height = 23
        Me.TownTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        Me.TownTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Viewable
        Me.TownTextBox_Label = New Label() With {.Caption = "Town:"}
        Me.TownTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

#Region "Contact Grid"

        ' The GridColumn calls pass 25 positional arguments each. A change must keep every value
        ' in its position: the name is first, the column type second, the caption third, the
        ' permission type sixth and the security group fourteenth.
        ContactGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ContactGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Differs from the other housekeeping columns by being pinned left and passing 21 in the
        ' fourth position.
        ContactGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBoxColumn, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The fully qualified path names the data layer's Contact.Fields, not this class, which is
        ' also called Fields. Renaming a constant there renames the column here.
        ContactGrid_Columns.AddressID = New GridColumn(ZALRONOR.Common.DAL.Silos.Contact.Fields.ADDRESSID, ColumnType.IntegerColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.ClientID = New GridColumn(ZALRONOR.Common.DAL.Silos.Contact.Fields.CLIENTID, ColumnType.IntegerColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ContactGrid_Columns.ContactID = New GridColumn(ZALRONOR.Common.DAL.Silos.Contact.Fields.CONTACTID, ColumnType.IntegerColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.FaxNo = New GridColumn(ZALRONOR.Common.DAL.Silos.Contact.Fields.FAXNO, ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.FirstName = New GridColumn(ZALRONOR.Common.DAL.Silos.Contact.Fields.FIRSTNAME, ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.HomePhone = New GridColumn(ZALRONOR.Common.DAL.Silos.Contact.Fields.HOMEPHONE, ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The contact's active flag is a check-box column but Hidden, so it is present in the grid
        ' without being shown.
        ContactGrid_Columns.IsActive = New GridColumn(ZALRONOR.Common.DAL.Silos.Contact.Fields.ISACTIVE, ColumnType.CheckBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ContactGrid_Columns.LastName = New GridColumn(ZALRONOR.Common.DAL.Silos.Contact.Fields.LASTNAME, ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.Notes = New GridColumn(ZALRONOR.Common.DAL.Silos.Contact.Fields.NOTES, ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.SupplierID = New GridColumn(ZALRONOR.Common.DAL.Silos.Contact.Fields.SUPPLIERID, ColumnType.IntegerColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.TitleID = New GridColumn(ZALRONOR.Common.DAL.Silos.Contact.Fields.TITLEID, ColumnType.IntegerColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


        ' Visible contact columns are Viewable, with a caption in the third position, a number in
        ' the eleventh and Suppliers in the fourteenth. None of them sets the fourth value.
        ContactGrid_Columns.ContactShortName = New GridColumn(ZALRONOR.Common.DAL.Silos.Contact.Fields.CONTACTSHORTNAME, ColumnType.TextBoxColumn, "Contact Short", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Viewable, False, False, False, False, 101, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.Position = New GridColumn(ZALRONOR.Common.DAL.Silos.Contact.Fields.POSITION, ColumnType.TextBoxColumn, "Position", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Viewable, False, False, False, False, 50, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.Department = New GridColumn(ZALRONOR.Common.DAL.Silos.Contact.Fields.DEPARTMENT, ColumnType.TextBoxColumn, "Department", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Viewable, False, False, False, False, 50, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.OfficePhone = New GridColumn(ZALRONOR.Common.DAL.Silos.Contact.Fields.OFFICEPHONE, ColumnType.TextBoxColumn, "Office Phone", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Viewable, False, False, False, False, 50, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.MobilePhone = New GridColumn(ZALRONOR.Common.DAL.Silos.Contact.Fields.MOBILEPHONE, ColumnType.TextBoxColumn, "Mobile Phone", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Viewable, False, False, False, False, 50, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.EmailAddress = New GridColumn(ZALRONOR.Common.DAL.Silos.Contact.Fields.EMAILADDRESS, ColumnType.TextBoxColumn, "Email Address", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Viewable, False, False, False, False, 100, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Headed "Address" even though its field constant is SHORTADDRESS.
        ContactGrid_Columns.ShortAddress = New GridColumn(ZALRONOR.Common.DAL.Silos.Contact.Fields.SHORTADDRESS, ColumnType.TextBoxColumn, "Address", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Viewable, False, False, False, False, 152, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Check-box columns with Optional permission, 60 in the fourth position and centred
        ' content. vbNewLine splits each header over two lines, for example Key above Contact?.
        ContactGrid_Columns.IsKeyContact = New GridColumn(ZALRONOR.Common.DAL.Silos.Contact.Fields.ISKEYCONTACT, ColumnType.CheckBoxColumn, "Key" & vbNewLine & "Contact?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Optional, False, False, False, False, Nothing, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.IsPurchaseOrderContact = New GridColumn(ZALRONOR.Common.DAL.Silos.Contact.Fields.ISPURCHASEORDERCONTACT, ColumnType.CheckBoxColumn, "PO" & vbNewLine & "Contact?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Optional, False, False, False, False, Nothing, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Named by a literal rather than a field constant. It is the only column of this grid with
        ' True in the seventh position, and it uses the Clients group rather than Suppliers.
        ContactGrid_Columns.EditContactButton = New GridColumn("CONTACTGRID_EDITCONTACTBUTTON", ColumnType.ButtonColumn, ">>", 28, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Optional, True, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Receives the structure's type, so the Shared columns above must already be assigned. The
        ' third argument is the same CONTACTID constant the hidden ContactID column uses. Empty
        ' slots between commas take the Grid constructor's optional defaults, with True in the
        ' ninth position and the group in the eleventh.
        Me.ContactGrid = New Grid("ContactGrid", GetType(ContactGrid_Columns), ZALRONOR.Common.DAL.Silos.Contact.Fields.CONTACTID, PermissionType.Optional, , , , , True,, "Suppliers")

#End Region

#Region "Contact Log Grid"

        ' The log grid gets its own six hidden housekeeping columns, configured exactly like the
        ' contact grid's.
        ContactLogGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ContactLogGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBoxColumn, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBoxColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Hidden id and link columns for the log, named from the ContactLog field constants, with
        ' the same fully qualified path as the contact columns.
        ContactLogGrid_Columns.ContactID = New GridColumn(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.CONTACTID, ColumnType.IntegerColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.ContactLogID = New GridColumn(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.CONTACTLOGID, ColumnType.IntegerColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.SupplierID = New GridColumn(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.SUPPLIERID, ColumnType.IntegerColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.TrafficLightID = New GridColumn(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.TRAFFICLIGHTID, ColumnType.IntegerColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The format is a .NET custom pattern given twice, in positions 23 and 24. dd MMM yyyy
        ' HH:mm shows a two-digit day, a culture-dependent abbreviated month, a four-digit year
        ' and 24-hour time. These are TextBoxColumns, not a date column type.
        ContactLogGrid_Columns.AddedDateTime = New GridColumn(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.ADDEDDATETIME, ColumnType.TextBoxColumn, "Logged Date", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Viewable, False, False, False, False, Nothing, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' vbNewLine splits the header into Logged and By. The number in the eleventh position is
        ' 4, the same as the Action By column.
        ContactLogGrid_Columns.AddedByUserInitials = New GridColumn(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.ADDEDBYUSERINITIALS, ColumnType.TextBoxColumn, "Logged" & vbNewLine & "By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Viewable, False, False, False, False, 4, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.Subject = New GridColumn(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.SUBJECT, ColumnType.TextBoxColumn, "Subject", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Viewable, False, False, False, False, 50, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Uses the pattern dd MMM yyyy with no time part, centred, with 90 in the fourth position.
        ContactLogGrid_Columns.ActionDate = New GridColumn(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.ACTIONDATE, ColumnType.TextBoxColumn, "Action Due", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Viewable, False, False, False, False, Nothing, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        ContactLogGrid_Columns.ActionByUserInitials = New GridColumn(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.ACTIONBYUSERINITIALS, ColumnType.TextBoxColumn, "Action" & vbNewLine & "By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Viewable, False, False, False, False, 4, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.ActionPriorityName = New GridColumn(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.ACTIONPRIORITYNAME, ColumnType.TextBoxColumn, "Priority", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Viewable, False, False, False, False, 15, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Uses the same pattern and fourth-position width as AddedDateTime, so the two date-time
        ' columns line up.
        ContactLogGrid_Columns.CompletedDateTime = New GridColumn(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.COMPLETEDDATETIME, ColumnType.TextBoxColumn, "Completed Date", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Viewable, False, False, False, False, Nothing, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ContactLogGrid_Columns.ContactName = New GridColumn(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.CONTACTNAME, ColumnType.TextBoxColumn, "Contact", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Viewable, False, False, False, False, 101, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.ContactLogStatusName = New GridColumn(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.CONTACTLOGSTATUSNAME, ColumnType.TextBoxColumn, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Viewable, False, False, False, False, 9, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Like the contact grid's edit column: a literal name, a right-pinned >> button, True in
        ' the seventh position and the Clients group.
        ContactLogGrid_Columns.EditContactLog_SupplierButton = New GridColumn("CONTACTLOGGRID_EDITCONTACTLOG_SUPPLIERBUTTON", ColumnType.ButtonColumn, ">>", 28, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Optional, True, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Passes CONTACTLOGID as its key field. Its True sits in the seventh position, where
        ' ContactGrid's is in the ninth, so compare positions against the Grid constructor before
        ' copying either call.
        Me.ContactLogGrid = New Grid("ContactLogGrid", GetType(ContactLogGrid_Columns), ZALRONOR.Common.DAL.Silos.ContactLog.Fields.CONTACTLOGID, PermissionType.Optional, , , True, , , ,"Suppliers")

#End Region


#End Region


        ' The list order sets the tab order as Main, Contact, ContactLog. "Main" must match
        ' MainTab.Name. This line has to run after all three tabs are created.
        Me.Tabs = New TabStrip(New List(Of Tab) From {Me.MainTab, Me.ContactTab, Me.ContactLogTab}, "Main")
        ' The only place the stored configuration is used. Key handling for the tab strip is set
        ' up after the strip holds its tabs.
        Me.Tabs.UseCustomKeyHandlers(Me._cfg)


    End Sub

#End Region

End Class

End Namespace
