' Builds, in one constructor pass, every control the quote details screen uses and exposes each as
' a property through IFields: header labels, a strip of four tabs, save and cancel buttons for
' three of the tabs, quote action buttons, labelled input fields and two editable grids. Each tab,
' button, input field and field label gets a SecurityGroup, nearly always "Quotes", and each input
' field also gets a DesignPermissionType: View for display-only values, Update for editable ones.
' The grid column definitions live in Shared properties on two nested structures. Those columns
' are filled in before each Grid is built, because the Grid receives only the structure's type.
' The TabStrip is created last, from the tabs already built, and is then wired to key handling
' from the injected configuration.
Option Explicit On
Option Infer Off
Option Strict On

Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports ZALRONOR.Common.Models
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.Reports.Quotation.Custom
Imports ZALRONOR.Core.Enumerations
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Main.Screens.Quotation

Namespace Quote.Details

    Public Class Fields
        Implements IFields


#Region " Constants / Declarations "

        ''' <summary>
        ''' Kept from the constructor argument. In this class it is used only once, to give the
        ''' TabStrip its custom key handlers after the tabs exist.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region " Base Fields "

        ' Header
        Property HeaderPanelTitleLabel As Label
        ''' <summary>
        ''' Created in the constructor with a yellow 12 point font and no caption, unlike the title
        ''' label, which is fixed to "Quote Details".
        ''' </summary>
        Property HeaderPanelSubTitleLabel As Label
        ''' <summary>
        ''' Its caption is built once, at construction, from the current user's display name and
        ''' role joined by " - ", so a later change of user or role is not reflected here.
        ''' </summary>
        Property HeaderPanelUserInfoLabel As Label

        ' App Screen ID
        Property AppScreenID As Integer? = 858

        ''' <summary>
        ''' Every control property is assigned in this constructor and nowhere else in the class. A
        ''' consumer must therefore use an instance only after construction has completed.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Quote Details"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' AutoSize is off, so the label keeps whatever size it is given, and TopRight
            ' alignment pins the user text to that area's upper right corner.
            HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            ' Tab 1
            MainTab = New Tab With {.Name = "Main", .Caption = "Main Details"}
            ' Tab visibility is tied to the "Quotes" security group, the same group used by nearly
            ' every control below.
            MainTab.ControlPermissions.SecurityGroup = "Quotes"
            ' By the usual WinForms convention, & in a caption marks the following letter as the
            ' access key. Cancel is not flagged IsDataAction, while its paired Save is, so only
            ' Save is treated as a data action.
            MainCancelButton = New Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            ' DefaultTabStop is False on both save and cancel buttons, which keeps them out of the
            ' default tab order of the tab's fields.
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Quotes"

            ' Tab 2
            QuoteItemTab = New Tab With {.Name = "QuoteItem", .Caption = "Quote Items"}
            ' The Quote Items tab repeats the Main tab pattern: one tab, then a Cancel and Save
            ' pair with the same captions, height and permission group.
            QuoteItemTab.ControlPermissions.SecurityGroup = "Quotes"
            QuoteItemCancelButton = New Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            QuoteItemSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            QuoteItemSaveButton.ControlPermissions.SecurityGroup = "Quotes"

            ' Tab 3
            QuoteOptionTab = New Tab With {.Name = "QuoteOption", .Caption = "Quote Options"}
            QuoteOptionTab.ControlPermissions.SecurityGroup = "Quotes"
            ' Each tab's Cancel and Save captions use the same & access keys as the other tabs;
            ' only the tab they sit on tells them apart.
            QuoteOptionCancelButton = New Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            QuoteOptionSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            QuoteOptionSaveButton.ControlPermissions.SecurityGroup = "Quotes"

            ' Tab 4
            QuotationTab = New Tab With {.Name = "Quotation", .Caption = "Quote Document"}
            ' Unlike the first three tabs, the Quote Document tab gets no save or cancel pair
            ' here.
            QuotationTab.ControlPermissions.SecurityGroup = "Quotes"

            ' Action Buttons
            EditQuoteVersionButton = New Button With {.Caption = "Create New &Version", .Name = "EditQuoteVersion", .Height = 29, .IsDataAction = True}
            EditQuoteVersionButton.ControlPermissions.SecurityGroup = "Quotes"
            EditQuoteCopyButton = New Button With {.Caption = "Co&py Quote", .Name = "EditQuoteCopy", .Height = 29, .IsDataAction = True}
            EditQuoteCopyButton.ControlPermissions.SecurityGroup = "Quotes"
            EmailQuoteButton = New Button With {.Caption = "Em&ail Quote", .Name = "EmailQuote", .Height = 29, .IsDataAction = True}
            EmailQuoteButton.ControlPermissions.SecurityGroup = "Quotes"
            ' In a WinForms-style caption, && shows a literal ampersand, so this reads "Accept &
            ' Add Job" with J as the access key.
            EditQuoteToJobButton = New Button With {.Caption = "Accept && Add &Job", .Name = "EditQuoteToJob", .Height = 29, .IsDataAction = True}
            EditQuoteToJobButton.ControlPermissions.SecurityGroup = "Quotes"
            MarkAsRejectedButton = New Button With {.Caption = "Ma&rk As Rejected", .Name = "MarkAsRejected", .Height = 29, .IsDataAction = True}
            MarkAsRejectedButton.ControlPermissions.SecurityGroup = "Quotes"
            CancelQuoteButton = New Button With {.Caption = "Cancel &Quote", .Name = "CancelQuote", .Height = 29, .IsDataAction = True}
            CancelQuoteButton.ControlPermissions.SecurityGroup = "Quotes"
            DeleteButton = New Button With {.Caption = "Delete Quote", .Name = "Delete", .Height = 29, .IsDataAction = True}
            DeleteButton.ControlPermissions.SecurityGroup = "Quotes"

            ' These smaller buttons (height 23) sit beside individual fields. Viewing the job is
            ' governed by the "Jobs" group rather than "Quotes", and it is not a data action.
            Main_ViewJobButton = New Button With {.Caption = "Jo&b >>", .Name = "ViewJob", .Height = 23, .IsDataAction = False}
            Main_ViewJobButton.ControlPermissions.SecurityGroup = "Jobs"
            ' Of the four field-side buttons, only the file location selector is flagged
            ' IsDataAction; the view and client buttons are not.
            Main_FileLocationSelectorButton = New Button With {.Caption = "S&elect >>", .Name = "FileLocationSelector", .Height = 23, .IsDataAction = True}
            Main_FileLocationSelectorButton.ControlPermissions.SecurityGroup = "Quotes"
            Main_ExtViewFileFolderButton = New Button With {.Caption = "Vie&w >>", .Name = "ExtViewFileFolder", .Height = 23, .IsDataAction = False}
            Main_ExtViewFileFolderButton.ControlPermissions.SecurityGroup = "Quotes"
            ' Opening the client is governed by the "Clients" security group, so a user's access
            ' to it follows their client permissions, not their quote permissions.
            Main_EditClientButton = New Button With {.Caption = "Cl&ient >>", .Name = "EditClient", .Height = 23, .IsDataAction = False}
            Main_EditClientButton.ControlPermissions.SecurityGroup = "Clients"

            ' TextBoxes, Combos and Labels
            AddedByUserDisplayNameTextBox = New NonMaskedTextBox With {.Name = "AddedByUserDisplayNameTextBox", .Height = 23}
            AddedByUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Quotes"
            ' View permission marks display-only values. The same is done below for the added
            ' date, file location, quote number, status, sent date, version and client email.
            AddedByUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
            AddedByUserDisplayNameTextBox_Label = New Label With {.Caption = "Added By:"}
            AddedByUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            ' The format shows a two-digit day, an abbreviated month name, a four-digit year and
            ' 24-hour hours and minutes. The nullable Date type lets the box hold no value.
            AddedDateTimeTextBox = New MaskedDateTimeTextBox(Of Date?) With {.Name = "AddedDateTimeTextBox", .FormatString = "dd MMM yyyy HH:mm", .Height = 23}
            AddedDateTimeTextBox.ControlPermissions.SecurityGroup = "Quotes"
            AddedDateTimeTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
            AddedDateTimeTextBox_Label = New Label With {.Caption = "On:"}
            AddedDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            BuildTypeIDComboBox = New ComboBox With {.Name = "BuildTypeIDComboBox", .Height = 23}
            BuildTypeIDComboBox.ControlPermissions.SecurityGroup = "Quotes"
            BuildTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            BuildTypeIDComboBox_Label = New Label With {.Caption = "Build Type:"}
            BuildTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            CabTypeIDComboBox = New ComboBox With {.Name = "CabTypeIDComboBox", .Height = 23}
            CabTypeIDComboBox.ControlPermissions.SecurityGroup = "Quotes"
            CabTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            CabTypeIDComboBox_Label = New Label With {.Caption = "Cab Type:"}
            CabTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            ' IsRequired is set on exactly four inputs: client, quoted by, quote date and vehicle
            ' quantity. Each of their labels carries a trailing "*" typed into the caption, so the
            ' two must be kept in step by hand.
            ClientIDComboBox = New ComboBox With {.Name = "ClientIDComboBox", .IsRequired = True, .Height = 23}
            ClientIDComboBox.ControlPermissions.SecurityGroup = "Quotes"
            ClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            ClientIDComboBox_Label = New Label With {.Caption = "Client: *"}
            ClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            EndClientIDComboBox = New ComboBox With {.Name = "EndClientIDComboBox", .Height = 23}
            EndClientIDComboBox.ControlPermissions.SecurityGroup = "Quotes"
            EndClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            EndClientIDComboBox_Label = New Label With {.Caption = "End User:"}
            EndClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            ' File location is View only, and its text box is separate from the selector and view
            ' buttons created above.
            FileLocationTextBox = New NonMaskedTextBox With {.Name = "FileLocationTextBox", .Height = 23}
            FileLocationTextBox.ControlPermissions.SecurityGroup = "Quotes"
            FileLocationTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
            FileLocationTextBox_Label = New Label With {.Caption = "File Location:"}
            FileLocationTextBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            ' Format "g" prints a decimal without thousands separators or forced decimals, so 7.5
            ' formats as "7.5" and 12 as "12". The range is 0 to 100,000,000,000.
            GVWTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "GVWTextBox", .MinValue = 0, .MaxValue = 100000000000, .FormatString = "g", .Height = 23}
            GVWTextBox.ControlPermissions.SecurityGroup = "Quotes"
            GVWTextBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            GVWTextBox_Label = New Label With {.Caption = "GVW (tonnes):"}
            GVWTextBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            HeightDimensionTypeIDComboBox = New ComboBox With {.Name = "HeightDimensionTypeIDComboBox", .Height = 23}
            HeightDimensionTypeIDComboBox.ControlPermissions.SecurityGroup = "Quotes"
            HeightDimensionTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            HeightDimensionTypeIDComboBox_Label = New Label With {.Caption = "Type:"}
            HeightDimensionTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            ' "c2" formats as currency with two decimals in the current culture, so 1234.5 appears
            ' as 1,234.50 with the culture's currency symbol. The upper limit of 1,000,000,000,000
            ' is shared with the total price and the option price column.
            IVAPriceTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "IVAPriceTextBox", .MinValue = 0, .MaxValue = 1000000000000, .FormatString = "c2", .Height = 23}
            IVAPriceTextBox.ControlPermissions.SecurityGroup = "Quotes"
            IVAPriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            IVAPriceTextBox_Label = New Label With {.Caption = "Type Approval Exc VAT:"}
            IVAPriceTextBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            LengthDimensionTypeIDComboBox = New ComboBox With {.Name = "LengthDimensionTypeIDComboBox", .Height = 23}
            LengthDimensionTypeIDComboBox.ControlPermissions.SecurityGroup = "Quotes"
            LengthDimensionTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            LengthDimensionTypeIDComboBox_Label = New Label With {.Caption = "Type:"}
            LengthDimensionTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            ' Manufacturer, like the other unrequired combos, gets only a Name and height here;
            ' its items are not filled in by this class.
            ManufacturerIDComboBox = New ComboBox With {.Name = "ManufacturerIDComboBox", .Height = 23}
            ManufacturerIDComboBox.ControlPermissions.SecurityGroup = "Quotes"
            ManufacturerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            ManufacturerIDComboBox_Label = New Label With {.Caption = "Manufacturer:"}
            ManufacturerIDComboBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            ' The upper limit of 2,000,000,000 stays below Integer's maximum of 2,147,483,647, so
            ' it is valid for the Integer box. "n0" shows thousands separators and no decimals.
            NoOfAxlesTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "NoOfAxlesTextBox", .MinValue = 0, .MaxValue = 2000000000, .FormatString = "n0", .Height = 23}
            NoOfAxlesTextBox.ControlPermissions.SecurityGroup = "Quotes"
            NoOfAxlesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            NoOfAxlesTextBox_Label = New Label With {.Caption = "No Of Axles:"}
            NoOfAxlesTextBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            ' IsMultiLine is set, yet the height is the same 23 as single-line boxes; the shown
            ' code sets no other size for it.
            NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox", .IsMultiLine = True, .Height = 23}
            NotesTextBox.ControlPermissions.SecurityGroup = "Quotes"
            NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            NotesTextBox_Label = New Label With {.Caption = "Notes:"}
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            ' "d0" prints whole numbers without grouping, so 1998 shows as "1998". The "n0" used
            ' for axles would instead give "1,998".
            ProductionYearTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "ProductionYearTextBox", .MinValue = 0, .MaxValue = 2000000000, .FormatString = "d0", .Height = 23}
            ProductionYearTextBox.ControlPermissions.SecurityGroup = "Quotes"
            ProductionYearTextBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            ProductionYearTextBox_Label = New Label With {.Caption = "Production Year:"}
            ProductionYearTextBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            QuoteByUIDComboBox = New ComboBox With {.Name = "QuoteByUIDComboBox", .IsRequired = True, .Height = 23}
            QuoteByUIDComboBox.ControlPermissions.SecurityGroup = "Quotes"
            QuoteByUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            QuoteByUIDComboBox_Label = New Label With {.Caption = "Quoted By: *"}
            QuoteByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            ' CDate parses these strings using the current culture. Both strings have 01 as day
            ' and as month, so they parse to the same value whichever order the culture reads. The
            ' picker itself displays day/month/year.
            QuoteDateDatePicker = New DatePicker With {.Name = "QuoteDateDatePicker", .IsRequired = True, .MinValue = CDate("01/01/2000"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd/MM/yyyy", .Height = 23}
            QuoteDateDatePicker.ControlPermissions.SecurityGroup = "Quotes"
            QuoteDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Update
            QuoteDateDatePicker_Label = New Label With {.Caption = "Quote Date: *"}
            QuoteDateDatePicker_Label.ControlPermissions.SecurityGroup = "Quotes"

            ' Unlike the other numeric boxes, quote number and version number have no MinValue or
            ' MaxValue set, and both are View only.
            QuoteNoTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "QuoteNoTextBox", .FormatString = "d0", .Height = 23}
            QuoteNoTextBox.ControlPermissions.SecurityGroup = "Quotes"
            QuoteNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
            QuoteNoTextBox_Label = New Label With {.Caption = "Quote No:"}
            QuoteNoTextBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            QuoteStatusNameTextBox = New NonMaskedTextBox With {.Name = "QuoteStatusNameTextBox", .Height = 23}
            QuoteStatusNameTextBox.ControlPermissions.SecurityGroup = "Quotes"
            QuoteStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
            QuoteStatusNameTextBox_Label = New Label With {.Caption = "Quote Status:"}
            QuoteStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            SentDateTimeTextBox = New MaskedDateTimeTextBox(Of Date?) With {.Name = "SentDateTimeTextBox", .FormatString = "dd MMM yyyy HH:mm", .Height = 23}
            SentDateTimeTextBox.ControlPermissions.SecurityGroup = "Quotes"
            SentDateTimeTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
            SentDateTimeTextBox_Label = New Label With {.Caption = "Date Sent:"}
            SentDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            ' The total price excluding VAT is editable (Update permission), not derived for
            ' display, even though option prices are summed in the options grid.
            TotalExcVATTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "TotalExcVATTextBox", .MinValue = 0, .MaxValue = 1000000000000, .FormatString = "c2", .Height = 23}
            TotalExcVATTextBox.ControlPermissions.SecurityGroup = "Quotes"
            TotalExcVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            TotalExcVATTextBox_Label = New Label With {.Caption = "Total Price Exc VAT:"}
            TotalExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            ' The dimensions are Decimal boxes formatted "n0", so fractions are not shown. By
            ' standard .NET formatting, 2500.6 would format as "2,501".
            VehicleHeightTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "VehicleHeightTextBox", .MinValue = 0, .MaxValue = 100000000000, .FormatString = "n0", .Height = 23}
            VehicleHeightTextBox.ControlPermissions.SecurityGroup = "Quotes"
            VehicleHeightTextBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            VehicleHeightTextBox_Label = New Label With {.Caption = "Height (mm):"}
            VehicleHeightTextBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            VehicleLengthTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "VehicleLengthTextBox", .MinValue = 0, .MaxValue = 100000000000, .FormatString = "n0", .Height = 23}
            VehicleLengthTextBox.ControlPermissions.SecurityGroup = "Quotes"
            VehicleLengthTextBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            VehicleLengthTextBox_Label = New Label With {.Caption = "Length (mm):"}
            VehicleLengthTextBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            ' Vehicle quantity is required, but its MinValue of 0 still admits zero.
            VehicleQtyTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "VehicleQtyTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 2000000000, .FormatString = "n0", .Height = 23}
            VehicleQtyTextBox.ControlPermissions.SecurityGroup = "Quotes"
            VehicleQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            VehicleQtyTextBox_Label = New Label With {.Caption = "Vehicle Qty: *"}
            VehicleQtyTextBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            VehicleWidthTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "VehicleWidthTextBox", .MinValue = 0, .MaxValue = 100000000000, .FormatString = "n0", .Height = 23}
            VehicleWidthTextBox.ControlPermissions.SecurityGroup = "Quotes"
            VehicleWidthTextBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            VehicleWidthTextBox_Label = New Label With {.Caption = "Width (mm):"}
            VehicleWidthTextBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            ' "n0" here groups thousands, whereas the quote number above uses "d0" without
            ' grouping.
            VersionNoTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "VersionNoTextBox", .FormatString = "n0", .Height = 23}
            VersionNoTextBox.ControlPermissions.SecurityGroup = "Quotes"
            VersionNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
            VersionNoTextBox_Label = New Label With {.Caption = "Version:"}
            VersionNoTextBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            ' The height, length and width dimension type labels all read "Type:". Only the
            ' property name ties each to its dimension.
            WidthDimensionTypeIDComboBox = New ComboBox With {.Name = "WidthDimensionTypeIDComboBox", .Height = 23}
            WidthDimensionTypeIDComboBox.ControlPermissions.SecurityGroup = "Quotes"
            WidthDimensionTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            WidthDimensionTypeIDComboBox_Label = New Label With {.Caption = "Type:"}
            WidthDimensionTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            ClientContactIDComboBox = New ComboBox With {.Name = "ClientContactIDComboBox", .Height = 23}
            ClientContactIDComboBox.ControlPermissions.SecurityGroup = "Quotes"
            ClientContactIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            ClientContactIDComboBox_Label = New Label With {.Caption = "Client Contact:"}
            ClientContactIDComboBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            VehicleModelIDComboBox = New ComboBox With {.Name = "VehicleModelIDComboBox", .Height = 23}
            VehicleModelIDComboBox.ControlPermissions.SecurityGroup = "Quotes"
            VehicleModelIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            VehicleModelIDComboBox_Label = New Label With {.Caption = "Model:"}
            VehicleModelIDComboBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            ' The client email is shown for reference only (View permission) and has no edit path
            ' on this screen.
            EmailAddressTextBox = New NonMaskedTextBox With {.Name = "EmailAddressTextBox", .Height = 23}
            EmailAddressTextBox.ControlPermissions.SecurityGroup = "Quotes"
            EmailAddressTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
            EmailAddressTextBox_Label = New Label With {.Caption = "Client Email:"}
            EmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            ' Captioned "Miscellaneous:", which differs from its property name. It is multiline
            ' like the notes box.
            AdditionalNotesTextBox = New NonMaskedTextBox With {.Name = "AdditionalNotesTextBox", .IsMultiLine = True, .Height = 23}
            AdditionalNotesTextBox.ControlPermissions.SecurityGroup = "Quotes"
            AdditionalNotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            AdditionalNotesTextBox_Label = New Label With {.Caption = "Miscellaneous:"}
            AdditionalNotesTextBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            ' Quote Item Grid Columns
            QuoteItemGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.text)
            QuoteItemGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.text)
            QuoteItemGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.text)
            QuoteItemGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.text)
            ' The error button column is 21 wide and pinned left, mirroring the 21-wide delete
            ' column pinned right.
            QuoteItemGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.text, , 21, PinnedColumnPosition.Left)
            QuoteItemGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.text)

            ' Both ID columns get only a field name and numeric type, with no caption or
            ' permission. The record key handed to the Grid below is QUOTEITEMID.
            QuoteItemGrid_Columns.QuoteID = New GridColumn(QuoteItem.Fields.QUOTEID, ColumnType.numeric)
            QuoteItemGrid_Columns.QuoteItemID = New GridColumn(QuoteItem.Fields.QUOTEITEMID, ColumnType.numeric)
            ' A combo column editable under Update permission and left-aligned. The last two
            ' arguments pass ItemType's ID and name fields, which the column is given for its
            ' lookup between stored item type IDs and shown names.
            QuoteItemGrid_Columns.ItemTypeID = New GridColumn(QuoteItem.Fields.ITEMTYPEID, ColumnType.combo, "Item Type", , , PermissionType.Update, False, False, False, True, , , , "Quotes", , , , , ContentAlignment.MiddleLeft, ZALRONOR.Common.DAL.Silos.ItemType.Fields.ITEMTYPEID, ZALRONOR.Common.DAL.Silos.ItemType.Fields.ITEMTYPENAME)
            QuoteItemGrid_Columns.Notes = New GridColumn(QuoteItem.Fields.NOTES, ColumnType.text, "Notes", , , PermissionType.Update, False, , , , 250, , , "Quotes", , , , , ContentAlignment.MiddleLeft)
            ' The delete column shows "X" and is 21 wide, pinned right, and needs Update
            ' permission in "Quotes". Its name is a fixed string, not a QuoteItem field, so it
            ' maps to no stored value.
            QuoteItemGrid_Columns.DeleteButton = New GridColumn("QUOTEITEMGRID_DELETEBUTTON", ColumnType.button, "X", 21, PinnedColumnPosition.Right, PermissionType.Update, False, True, False, , , , , "Quotes")

            ' The Grid receives only the column structure's type, so the Shared column properties
            ' it can find there are the ones just assigned above. QUOTEITEMID is passed as the row
            ' key.
            QuoteItemGrid = New Grid("QuoteItemGrid", GetType(QuoteItemGrid_Columns), QuoteItem.Fields.QUOTEITEMID, PermissionType.Update, _
                                     False, False, False, False, False, False, "Quotes")

            ' Quote Option Grid Columns
            QuoteOptionGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.text)
            QuoteOptionGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.text)
            QuoteOptionGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.text)
            QuoteOptionGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.text)
            QuoteOptionGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.text, , 21, PinnedColumnPosition.Left)
            QuoteOptionGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.text)

            QuoteOptionGrid_Columns.QuoteID = New GridColumn(QuoteOption.Fields.QUOTEID, ColumnType.numeric)
            QuoteOptionGrid_Columns.QuoteOptionID = New GridColumn(QuoteOption.Fields.QUOTEOPTIONID, ColumnType.numeric)
            ' The option number column is View only, 60 wide, right-aligned and formatted "n0", so
            ' users see it but cannot edit it.
            QuoteOptionGrid_Columns.OptionNo = New GridColumn(QuoteOption.Fields.OPTIONNO, ColumnType.numeric, "Option No", 60, , PermissionType.View, , , , , , , , "Quotes", , , , , ContentAlignment.MiddleRight, , , , "n0", "n0")
            ' The option Notes field is captioned "Description", not "Notes" as in the items grid.
            QuoteOptionGrid_Columns.Notes = New GridColumn(QuoteOption.Fields.NOTES, ColumnType.text, "Description", , , PermissionType.Update, , , , , 400, , , "Quotes")
            ' vbCrLf splits the header over two lines, "Price" and "Exc VAT". The range runs from
            ' 0 to the Long literal 1,000,000,000,000. ColumnSummaryType.Sum with "c2" adds a
            ' total of all option prices, so three options at 100, 250.5 and 49.5 sum to 400.00.
            QuoteOptionGrid_Columns.PriceExcVAT = New GridColumn(QuoteOption.Fields.PRICEEXCVAT, ColumnType.numeric, "Price" & vbCrLf & "Exc VAT", 90, , PermissionType.Update, , , , True, , 0, 1000000000000L, "Quotes", ColumnSummaryType.Sum, "c2", , , ContentAlignment.MiddleRight, , , , "c2", "c2")
            ' A check column captioned "Accepted?", 60 wide, centred and editable under Update
            ' permission.
            QuoteOptionGrid_Columns.IsConfirmed = New GridColumn(QuoteOption.Fields.ISCONFIRMED, ColumnType.check, "Accepted?", 60, , PermissionType.Update, , , , , , , , "Quotes", , , , False, ContentAlignment.MiddleCenter)
            QuoteOptionGrid_Columns.DeleteButton = New GridColumn("QUOTEOPTIONGRID_DELETEBUTTON", ColumnType.button, "X", 21, PinnedColumnPosition.Right, PermissionType.Update, False, True, False, , , , , "Quotes")

            ' Same construction as the items grid, keyed on QUOTEOPTIONID and reading its columns
            ' from QuoteOptionGrid_Columns.
            QuoteOptionGrid = New Grid("QuoteOptionGrid", GetType(QuoteOptionGrid_Columns), QuoteOption.Fields.QUOTEOPTIONID, PermissionType.Update, _
                                       False, False, False, False, False, False, "Quotes")

            ' Tab Navigation
            Tabs = New TabStrip(New List(Of Tab)({MainTab, QuoteItemTab, QuoteOptionTab, QuotationTab}), "Main")
            ' Called only once Tabs is assigned, because it acts on the new TabStrip. It is the
            ' sole use of the stored configuration.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        ' Tab Navigation
        Property Tabs As TabStrip
        ''' <summary>
        ''' The four tab properties hold the same Tab objects the TabStrip was built from, so
        ''' changes made through either affect the same tab.
        ''' </summary>
        Property MainTab As Tab
        Property QuoteItemTab As Tab
        Property QuoteOptionTab As Tab
        Property QuotationTab As Tab


        ' Save Tab 1
        Property MainSaveButton As Button
        Property MainCancelButton As Button

        ' Save Tab 2
        Property QuoteItemSaveButton As Button
        Property QuoteItemCancelButton As Button

        ' Save Tab 3
        Property QuoteOptionSaveButton As Button
        Property QuoteOptionCancelButton As Button

        ' Reports 
        Property Quotation_TabReport As Report

#End Region

#Region " Button Field Declaractions "

        ' Action Buttons
        Property EditQuoteVersionButton As Button
        ''' <summary>
        ''' These action buttons are exposed for wiring elsewhere; this class only creates them and
        ''' sets their captions, names and permissions.
        ''' </summary>
        Property EditQuoteCopyButton As Button
        Property EmailQuoteButton As Button
        Property EditQuoteToJobButton As Button
        Property MarkAsRejectedButton As Button
        Property CancelQuoteButton As Button
        Property DeleteButton As Button

        ''' <summary>
        ''' The Main_ prefix groups the small buttons that sit beside fields on the main tab, as
        ''' opposed to the quote-level actions above.
        ''' </summary>
        Property Main_ViewJobButton As Button
        Property Main_FileLocationSelectorButton As Button
        Property Main_ExtViewFileFolderButton As Button
        Property Main_EditClientButton As Button

#End Region

#Region " Label And Field Definitions "

        ''' <summary>
        ''' These values are not set anywhere in this class and start as Nothing. The nullable
        ''' Boolean and Integer types let "not yet known" be told apart from False or zero.
        ''' </summary>
        Property ClientContactName As String = Nothing
        ''' <summary>
        ''' Three states are possible: Nothing before it is set, then True or False.
        ''' </summary>
        Property IsSent As Boolean? = Nothing
        Property NotHasJob As Boolean? = Nothing
        Property QuoteFullName As String = Nothing
        ''' <summary>
        ''' Starts as Nothing and is not assigned by this class, so consumers reading it must allow
        ''' for Nothing.
        ''' </summary>
        Property QuoteID As Integer? = Nothing
        Property QuoteStatusID As Integer? = Nothing

        ' Labels
        Property AddedByUserDisplayNameTextBox_Label As Label
        ''' <summary>
        ''' Each label property is paired by name with the input it captions (the input name plus
        ''' _Label) and is created right after that input in the constructor.
        ''' </summary>
        Property AddedDateTimeTextBox_Label As Label
        Property BuildTypeIDComboBox_Label As Label
        Property CabTypeIDComboBox_Label As Label
        Property ClientIDComboBox_Label As Label
        Property EndClientIDComboBox_Label As Label
        Property FileLocationTextBox_Label As Label
        Property GVWTextBox_Label As Label
        Property HeightDimensionTypeIDComboBox_Label As Label
        Property IVAPriceTextBox_Label As Label
        Property LengthDimensionTypeIDComboBox_Label As Label
        Property ManufacturerIDComboBox_Label As Label
        Property NoOfAxlesTextBox_Label As Label
        Property NotesTextBox_Label As Label
        Property ProductionYearTextBox_Label As Label
        Property QuoteByUIDComboBox_Label As Label
        Property QuoteDateDatePicker_Label As Label
        Property QuoteNoTextBox_Label As Label
        Property QuoteStatusNameTextBox_Label As Label
        Property SentDateTimeTextBox_Label As Label
        Property TotalExcVATTextBox_Label As Label
        Property VehicleHeightTextBox_Label As Label
        Property VehicleLengthTextBox_Label As Label
        Property VehicleQtyTextBox_Label As Label
        Property VehicleWidthTextBox_Label As Label
        Property VersionNoTextBox_Label As Label
        Property WidthDimensionTypeIDComboBox_Label As Label
        Property ClientContactIDComboBox_Label As Label
        Property VehicleModelIDComboBox_Label As Label
        Property EmailAddressTextBox_Label As Label
        Property AdditionalNotesTextBox_Label As Label

        ' TextBoxes and Combos
        Property AddedByUserDisplayNameTextBox As NonMaskedTextBox
        ''' <summary>
        ''' The declared types must match what the constructor assigns; for example, the two
        ''' date-time boxes are typed over a nullable Date so that an empty value is allowed.
        ''' </summary>
        Property AddedDateTimeTextBox As MaskedDateTimeTextBox(Of Date?)
        Property BuildTypeIDComboBox As ComboBox
        Property CabTypeIDComboBox As ComboBox
        Property ClientIDComboBox As ComboBox
        Property EndClientIDComboBox As ComboBox
        Property FileLocationTextBox As NonMaskedTextBox
        Property GVWTextBox As MaskedNumericTextBox(Of Decimal)
        Property HeightDimensionTypeIDComboBox As ComboBox
        Property IVAPriceTextBox As MaskedNumericTextBox(Of Decimal)
        Property LengthDimensionTypeIDComboBox As ComboBox
        Property ManufacturerIDComboBox As ComboBox
        Property NoOfAxlesTextBox As MaskedNumericTextBox(Of Integer)
        Property NotesTextBox As NonMaskedTextBox
        Property ProductionYearTextBox As MaskedNumericTextBox(Of Integer)
        Property QuoteByUIDComboBox As ComboBox
        Property QuoteDateDatePicker As DatePicker
        Property QuoteNoTextBox As MaskedNumericTextBox(Of Integer)
        Property QuoteStatusNameTextBox As NonMaskedTextBox
        Property SentDateTimeTextBox As MaskedDateTimeTextBox(Of Date?)
        Property TotalExcVATTextBox As MaskedNumericTextBox(Of Decimal)
        Property VehicleHeightTextBox As MaskedNumericTextBox(Of Decimal)
        Property VehicleLengthTextBox As MaskedNumericTextBox(Of Decimal)
        Property VehicleQtyTextBox As MaskedNumericTextBox(Of Integer)
        Property VehicleWidthTextBox As MaskedNumericTextBox(Of Decimal)
        Property VersionNoTextBox As MaskedNumericTextBox(Of Integer)
        Property WidthDimensionTypeIDComboBox As ComboBox
        Property ClientContactIDComboBox As ComboBox
        Property VehicleModelIDComboBox As ComboBox
        Property EmailAddressTextBox As NonMaskedTextBox
        Property AdditionalNotesTextBox As NonMaskedTextBox


        ' Grids
        Property QuoteItemGrid As Grid

        ''' <summary>
        ''' Built after its Shared columns are assigned. It is keyed on QUOTEOPTIONID.
        ''' </summary>
        Property QuoteOptionGrid As Grid

        ' Grid Column Declarations
        Friend Structure QuoteItemGrid_Columns
            ''' <summary>
            ''' Shared, not per instance, so every Fields instance reads the same column objects,
            ''' and each new instance's constructor replaces them.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn


            ''' <summary>
            ''' The data columns follow the bookkeeping ones; their GridColumn values are bound to
            ''' QuoteItem field names in the constructor.
            ''' </summary>
            Public Shared Property QuoteID As GridColumn
            Public Shared Property QuoteItemID As GridColumn
            Public Shared Property ItemTypeID As GridColumn
            Public Shared Property Notes As GridColumn
            Public Shared Property DeleteButton As GridColumn
        End Structure

        ''' <summary>
        ''' Has the same Shared, replaced-per-construction behaviour as the items grid's column
        ''' structure.
        ''' </summary>
        Friend Structure QuoteOptionGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' Adds OptionNo, PriceExcVAT and IsConfirmed to the items grid's pattern; PriceExcVAT
            ''' carries the summed total.
            ''' </summary>
            Public Shared Property QuoteID As GridColumn
            Public Shared Property QuoteOptionID As GridColumn
            Public Shared Property OptionNo As GridColumn
            Public Shared Property Notes As GridColumn
            Public Shared Property PriceExcVAT As GridColumn
            Public Shared Property IsConfirmed As GridColumn
            Public Shared Property DeleteButton As GridColumn
        End Structure


#End Region

    End Class

End Namespace
