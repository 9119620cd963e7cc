' Builds the controls for a job details screen and exposes each through IFields: header labels, a
' four-tab strip, Save and Cancel buttons for three of the tabs, job action buttons, labelled
' field editors and two grids. Most controls are tagged with a security group, and each field
' editor also gets a design permission type of View or Edit. Column definitions for the two grids
' live in Shared properties of nested structures, so each construction reassigns them for every
' instance. Columns are set before each Grid is built from its structure type, and the tab strip
' is built last from the finished tabs.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.Reports.JobCard.Custom
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace Job.Details

''' <summary>
''' All work happens in the constructor; the rest are auto-properties, so a consumer can swap a
''' control afterwards. The tab strip, however, holds the Tab objects that existed when it was
''' built, so replacing MainTab or another tab property later does not change the strip's list.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Kept from the constructor argument. Within this class it is read only once, when the
    ''' finished tab strip is handed to its custom key handlers on the last line of construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The three header labels have no security group, unlike almost every other control here. The
    ''' title gets fixed text, the subtitle starts with no caption, and the user info label is
    ''' filled from the current user when the constructor runs.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' The property initializer sets 860 before the constructor body runs. Because the type is
    ''' Integer?, a caller can also set it to Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 860 Implements IFields.AppScreenID
    ''' <summary>
    ''' Created at the very end of the constructor from the four Tab properties below, in the order
    ''' Main, JobItem, JobOption, JobCard.
    ''' </summary>
    Public Property Tabs As Layout.Tabs.TabStrip Implements IFields.Tabs
    Public Property MainTab As Layout.Tabs.Tab Implements IFields.MainTab
    Public Property JobItemTab As Layout.Tabs.Tab Implements IFields.JobItemTab
    Public Property JobOptionTab As Layout.Tabs.Tab Implements IFields.JobOptionTab
    Public Property JobCardTab As Layout.Tabs.Tab Implements IFields.JobCardTab

    ''' <summary>
    ''' The first three tabs each get their own Save and Cancel pair. Each Save is flagged
    ''' IsDataAction and placed in the Jobs group; each Cancel gets neither setting.
    ''' </summary>
    Public Property MainSaveButton As Buttons.Button Implements IFields.MainSaveButton
    Public Property MainCancelButton As Buttons.Button Implements IFields.MainCancelButton
    Public Property JobItemSaveButton As Buttons.Button Implements IFields.JobItemSaveButton
    Public Property JobItemCancelButton As Buttons.Button Implements IFields.JobItemCancelButton
    Public Property JobOptionSaveButton As Buttons.Button Implements IFields.JobOptionSaveButton
    Public Property JobOptionCancelButton As Buttons.Button Implements IFields.JobOptionCancelButton

    Public Property JobCard_TabReport As Common.Reports.JobCard.Custom.Report Implements IFields.JobCard_TabReport

    ''' <summary>
    ''' The four buttons without a Main_ prefix are 29 high, the same as the tab Save and Cancel
    ''' buttons. The four Main_ buttons are 23 high, the same height as the field editors.
    ''' </summary>
    Public Property MarkAsCompleteButton As Buttons.Button Implements IFields.MarkAsCompleteButton
    Public Property CancelJobButton As Buttons.Button Implements IFields.CancelJobButton
    Public Property DeleteButton As Buttons.Button Implements IFields.DeleteButton
    Public Property EditJob_CopyButton As Buttons.Button Implements IFields.EditJob_CopyButton
    Public Property Main_EditQuoteButton As Buttons.Button Implements IFields.Main_EditQuoteButton
    Public Property Main_FileLocationSelectorButton As Buttons.Button Implements IFields.Main_FileLocationSelectorButton
    Public Property Main_ExtViewFileFolderButton As Buttons.Button Implements IFields.Main_ExtViewFileFolderButton
    Public Property Main_ViewJobProductButton As Buttons.Button Implements IFields.Main_ViewJobProductButton

    ''' <summary>
    ''' These are three-state flags that start as Nothing, which is distinct from False. A reader
    ''' must check HasValue, or compare with Is Nothing, before treating the job as cancelled,
    ''' complete or not complete; a plain If on a Nothing value does not take the True branch.
    ''' </summary>
    Public Property IsCancelled As Boolean? = Nothing Implements IFields.IsCancelled
    Public Property IsComplete As Boolean? = Nothing Implements IFields.IsComplete
    Public Property IsNotComplete As Boolean? = Nothing Implements IFields.IsNotComplete
    ''' <summary>
    ''' JobID and QuoteID are Integer?, so "no value" stays distinct from an id of 0. JobFullName
    ''' likewise starts as Nothing, not as an empty string.
    ''' </summary>
    Public Property JobFullName As String = Nothing Implements IFields.JobFullName
    Public Property JobID As Integer? = Nothing Implements IFields.JobID
    Public Property QuoteID As Integer? = Nothing Implements IFields.QuoteID

    ''' <summary>
    ''' Every editor from here on has a partner _Label property. The constructor always gives each
    ''' pair the same security group. That group is Jobs for all of them except the Next Job Batch
    ''' pair.
    ''' </summary>
    Public Property AddedByUserDisplayNameTextBox_Label As Controls.Labels.Label Implements IFields.AddedByUserDisplayNameTextBox_Label
    Public Property AddedByUserDisplayNameTextBox As TextBoxes.NonMaskedTextBox Implements IFields.AddedByUserDisplayNameTextBox
    Public Property AddedDateTimeTextBox_Label As Controls.Labels.Label Implements IFields.AddedDateTimeTextBox_Label
    ''' <summary>
    ''' The two date-time text boxes use DateTime? as their type argument. The numeric boxes below
    ''' use non-nullable Decimal or Integer.
    ''' </summary>
    Public Property AddedDateTimeTextBox As TextBoxes.MaskedDateTimeTextBox(Of DateTime?) Implements IFields.AddedDateTimeTextBox
    Public Property BuildTypeIDComboBox_Label As Controls.Labels.Label Implements IFields.BuildTypeIDComboBox_Label
    Public Property BuildTypeIDComboBox As ComboBoxes.ComboBox Implements IFields.BuildTypeIDComboBox
    Public Property CabTypeIDComboBox_Label As Controls.Labels.Label Implements IFields.CabTypeIDComboBox_Label
    Public Property CabTypeIDComboBox As ComboBoxes.ComboBox Implements IFields.CabTypeIDComboBox
    Public Property ChassisColourTextBox_Label As Controls.Labels.Label Implements IFields.ChassisColourTextBox_Label
    Public Property ChassisColourTextBox As TextBoxes.NonMaskedTextBox Implements IFields.ChassisColourTextBox
    Public Property ChassisNoTextBox_Label As Controls.Labels.Label Implements IFields.ChassisNoTextBox_Label
    Public Property ChassisNoTextBox As TextBoxes.NonMaskedTextBox Implements IFields.ChassisNoTextBox
    Public Property ClientIDComboBox_Label As Controls.Labels.Label Implements IFields.ClientIDComboBox_Label
    Public Property ClientIDComboBox As ComboBoxes.ComboBox Implements IFields.ClientIDComboBox
    Public Property CompletionDateTextBox_Label As Controls.Labels.Label Implements IFields.CompletionDateTextBox_Label
    Public Property CompletionDateTextBox As TextBoxes.MaskedDateTimeTextBox(Of DateTime?) Implements IFields.CompletionDateTextBox
    Public Property EndClientIDComboBox_Label As Controls.Labels.Label Implements IFields.EndClientIDComboBox_Label
    Public Property EndClientIDComboBox As ComboBoxes.ComboBox Implements IFields.EndClientIDComboBox
    Public Property FileLocationTextBox_Label As Controls.Labels.Label Implements IFields.FileLocationTextBox_Label
    Public Property FileLocationTextBox As TextBoxes.NonMaskedTextBox Implements IFields.FileLocationTextBox
    Public Property GVWTextBox_Label As Controls.Labels.Label Implements IFields.GVWTextBox_Label
    ''' <summary>
    ''' GVW and the three vehicle dimensions are Decimal, while JobNo, NoOfAxles and ProductionYear
    ''' are Integer. The type argument decides which MinValue and MaxValue literals the constructor
    ''' can assign without conversion.
    ''' </summary>
    Public Property GVWTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal) Implements IFields.GVWTextBox
    Public Property HeightDimensionTypeIDComboBox_Label As Controls.Labels.Label Implements IFields.HeightDimensionTypeIDComboBox_Label
    Public Property HeightDimensionTypeIDComboBox As ComboBoxes.ComboBox Implements IFields.HeightDimensionTypeIDComboBox
    Public Property IsNextJobBatchCheckBox_Label As Controls.Labels.Label Implements IFields.IsNextJobBatchCheckBox_Label
    Public Property IsNextJobBatchCheckBox As Controls.CheckBoxes.CheckBox Implements IFields.IsNextJobBatchCheckBox
    Public Property IsReadyToPurchaseCheckBox_Label As Controls.Labels.Label Implements IFields.IsReadyToPurchaseCheckBox_Label
    Public Property IsReadyToPurchaseCheckBox As Controls.CheckBoxes.CheckBox Implements IFields.IsReadyToPurchaseCheckBox
    Public Property IsVehicleOnSiteCheckBox_Label As Controls.Labels.Label Implements IFields.IsVehicleOnSiteCheckBox_Label
    Public Property IsVehicleOnSiteCheckBox As Controls.CheckBoxes.CheckBox Implements IFields.IsVehicleOnSiteCheckBox
    Public Property JobByUIDComboBox_Label As Controls.Labels.Label Implements IFields.JobByUIDComboBox_Label
    Public Property JobByUIDComboBox As ComboBoxes.ComboBox Implements IFields.JobByUIDComboBox
    Public Property JobNoTextBox_Label As Controls.Labels.Label Implements IFields.JobNoTextBox_Label
    Public Property JobNoTextBox As TextBoxes.MaskedNumericTextBox(Of Integer) Implements IFields.JobNoTextBox
    Public Property JobPriceTextBox_Label As Controls.Labels.Label Implements IFields.JobPriceTextBox_Label
    Public Property JobPriceTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal) Implements IFields.JobPriceTextBox
    Public Property JobStatusNameTextBox_Label As Controls.Labels.Label Implements IFields.JobStatusNameTextBox_Label
    Public Property JobStatusNameTextBox As TextBoxes.NonMaskedTextBox Implements IFields.JobStatusNameTextBox
    Public Property LengthDimensionTypeIDComboBox_Label As Controls.Labels.Label Implements IFields.LengthDimensionTypeIDComboBox_Label
    Public Property LengthDimensionTypeIDComboBox As ComboBoxes.ComboBox Implements IFields.LengthDimensionTypeIDComboBox
    Public Property ManufacturerIDComboBox_Label As Controls.Labels.Label Implements IFields.ManufacturerIDComboBox_Label
    Public Property ManufacturerIDComboBox As ComboBoxes.ComboBox Implements IFields.ManufacturerIDComboBox
    Public Property NoOfAxlesTextBox_Label As Controls.Labels.Label Implements IFields.NoOfAxlesTextBox_Label
    Public Property NoOfAxlesTextBox As TextBoxes.MaskedNumericTextBox(Of Integer) Implements IFields.NoOfAxlesTextBox
    Public Property NotesTextBox_Label As Controls.Labels.Label Implements IFields.NotesTextBox_Label
    Public Property NotesTextBox As TextBoxes.NonMaskedTextBox Implements IFields.NotesTextBox
    Public Property PORefTextBox_Label As Controls.Labels.Label Implements IFields.PORefTextBox_Label
    Public Property PORefTextBox As TextBoxes.NonMaskedTextBox Implements IFields.PORefTextBox
    Public Property ProductionYearTextBox_Label As Controls.Labels.Label Implements IFields.ProductionYearTextBox_Label
    Public Property ProductionYearTextBox As TextBoxes.MaskedNumericTextBox(Of Integer) Implements IFields.ProductionYearTextBox
    Public Property QuoteNoTextTextBox_Label As Controls.Labels.Label Implements IFields.QuoteNoTextTextBox_Label
    Public Property QuoteNoTextTextBox As TextBoxes.NonMaskedTextBox Implements IFields.QuoteNoTextTextBox
    Public Property QuotePriceTextBox_Label As Controls.Labels.Label Implements IFields.QuotePriceTextBox_Label
    Public Property QuotePriceTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal) Implements IFields.QuotePriceTextBox
    Public Property StartDateDatePicker_Label As Controls.Labels.Label Implements IFields.StartDateDatePicker_Label
    ''' <summary>
    ''' The two dates use a DatePicker with fixed bounds, not the masked date-time text box used for
    ''' AddedDateTime and CompletionDate.
    ''' </summary>
    Public Property StartDateDatePicker As Controls.DateTimePickers.DatePicker Implements IFields.StartDateDatePicker
    Public Property TargetCompletionDateDatePicker_Label As Controls.Labels.Label Implements IFields.TargetCompletionDateDatePicker_Label
    Public Property TargetCompletionDateDatePicker As Controls.DateTimePickers.DatePicker Implements IFields.TargetCompletionDateDatePicker
    Public Property TotalOptionPriceExcVATTextBox_Label As Controls.Labels.Label Implements IFields.TotalOptionPriceExcVATTextBox_Label
    Public Property TotalOptionPriceExcVATTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal) Implements IFields.TotalOptionPriceExcVATTextBox
    Public Property VehicleHeightTextBox_Label As Controls.Labels.Label Implements IFields.VehicleHeightTextBox_Label
    Public Property VehicleHeightTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal) Implements IFields.VehicleHeightTextBox
    Public Property VehicleLengthTextBox_Label As Controls.Labels.Label Implements IFields.VehicleLengthTextBox_Label
    Public Property VehicleLengthTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal) Implements IFields.VehicleLengthTextBox
    Public Property VehicleWidthTextBox_Label As Controls.Labels.Label Implements IFields.VehicleWidthTextBox_Label
    Public Property VehicleWidthTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal) Implements IFields.VehicleWidthTextBox
    Public Property WidthDimensionTypeIDComboBox_Label As Controls.Labels.Label Implements IFields.WidthDimensionTypeIDComboBox_Label
    Public Property WidthDimensionTypeIDComboBox As ComboBoxes.ComboBox Implements IFields.WidthDimensionTypeIDComboBox
    Public Property ClientContactIDComboBox_Label As Controls.Labels.Label Implements IFields.ClientContactIDComboBox_Label
    Public Property ClientContactIDComboBox As ComboBoxes.ComboBox Implements IFields.ClientContactIDComboBox
    Public Property VehicleModelIDComboBox_Label As Controls.Labels.Label Implements IFields.VehicleModelIDComboBox_Label
    Public Property VehicleModelIDComboBox As ComboBoxes.ComboBox Implements IFields.VehicleModelIDComboBox
    Public Property AdditionalNotesTextBox_Label As Controls.Labels.Label Implements IFields.AdditionalNotesTextBox_Label
    Public Property AdditionalNotesTextBox As TextBoxes.NonMaskedTextBox Implements IFields.AdditionalNotesTextBox

    ''' <summary>
    ''' Both grids are created with PermissionType.Edit and the Jobs group. Their column definitions
    ''' are the Shared properties of the two nested structures at the end of the class.
    ''' </summary>
    Public Property JobItemGrid As Grid Implements IFields.JobItemGrid
    Public Property JobOptionGrid As Grid Implements IFields.JobOptionGrid

    ''' <summary>
    ''' Builds everything in one fixed order: header labels, tabs with their Save and Cancel
    ''' buttons, action buttons, field editors with labels, grid columns and grids, then the tab
    ''' strip. Combo boxes get only a name, a height and, for two of them, IsRequired. Numeric and
    ''' date boxes get only a format and, for some, a range.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        ' Stored first, although only the final Tabs line reads it.
        _cfg = configuration

        ' The fonts come from StyleHelper at 14, 12 and 8.25 points; 8.25 is the usual WinForms
        ' default size. White and yellow text on these labels assume a dark header background.
        HeaderPanelTitleLabel = New Controls.Labels.Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Job Details"}
        HeaderPanelSubTitleLabel = New Controls.Labels.Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}
        ' The interpolated caption is evaluated once, here. It shows the display name and role as
        ' they were when this object was built; a later change to the current user is not
        ' reflected unless the caption is set again. With AutoSize off and TopRight alignment, the
        ' text stays anchored to the label's top right corner inside a fixed box.
        HeaderPanelUserInfoLabel = New Controls.Labels.Label With {.Caption = $"{WFSV.CurrentUser.DisplayName} - {WFSV.CurrentUser.UserRole}", .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = System.Drawing.ContentAlignment.TopRight}
        ' The Name "Main" is the same literal passed to the TabStrip constructor at the end. If
        ' one is renamed without the other, that literal no longer matches any tab name.
        MainTab = New Layout.Tabs.Tab With {.Name = "Main", .Caption = "Main Details"}
        MainTab.ControlPermissions.SecurityGroup = "Jobs"

        ' In WinForms captions, an ampersand before a letter marks that letter as the access key,
        ' so &Cancel and &Save use C and S. DefaultTabStop is False on both buttons of every tab
        ' pair.
        MainCancelButton = New Buttons.Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Jobs"

        ' Set up like the Main tab: Jobs group on the tab and on its Save button, nothing on its
        ' Cancel button.
        JobItemTab = New Layout.Tabs.Tab With {.Name = "JobItem", .Caption = "Job Items"}
        JobItemTab.ControlPermissions.SecurityGroup = "Jobs"

        JobItemCancelButton = New Buttons.Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        JobItemSaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        JobItemSaveButton.ControlPermissions.SecurityGroup = "Jobs"

        ' Same pattern for the options tab. Its grid has a price column that carries a sum
        ' summary.
        JobOptionTab = New Layout.Tabs.Tab With {.Name = "JobOption", .Caption = "Job Options"}
        JobOptionTab.ControlPermissions.SecurityGroup = "Jobs"

        JobOptionCancelButton = New Buttons.Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        JobOptionSaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        JobOptionSaveButton.ControlPermissions.SecurityGroup = "Jobs"


        ' The Job Card tab has no Save and Cancel pair. The buttons created next are the actions
        ' that run from it.
        JobCardTab = New Layout.Tabs.Tab With {.Name = "JobCard", .Caption = "Job Card"}
        JobCardTab.ControlPermissions.SecurityGroup = "Jobs"

        'JobCard Tab Buttons
        MarkAsCompleteButton = New Buttons.Button With {.Caption = "Mark As Invoiced", .Name = "MarkAsComplete", .Height = 29, .IsDataAction = True}
        ' The visible caption says Mark As Invoiced, while the Name and the property say
        ' MarkAsComplete; code reaches the button through the property. It has its own Job
        ' Invoiced group, separate from Jobs. Like the other job actions it is flagged
        ' IsDataAction and is 29 high.
        MarkAsCompleteButton.ControlPermissions.SecurityGroup = "Job Invoiced"

        ' C&ancel Job takes A as its access key, leaving C to the tab Cancel buttons. It sits in a
        ' separate Job Cancel group.
        CancelJobButton = New Buttons.Button With {.Caption = "C&ancel Job", .Name = "CancelJob", .Height = 29, .IsDataAction = True}
        CancelJobButton.ControlPermissions.SecurityGroup = "Job Cancel"

        ' Delete and Copy stay in the general Jobs group and are both IsDataAction. The caption
        ' Copy &Job gives Copy the access key J, while Delete Job has no ampersand and so no
        ' access key.
        DeleteButton = New Buttons.Button With {.Caption = "Delete Job", .Name = "Delete", .Height = 29, .IsDataAction = True}
        DeleteButton.ControlPermissions.SecurityGroup = "Jobs"

        EditJob_CopyButton = New Buttons.Button With {.Caption = "Copy &Job", .Name = "EditJob_Copy", .Height = 29, .IsDataAction = True}
        EditJob_CopyButton.ControlPermissions.SecurityGroup = "Jobs"

        ' This is one of only two buttons here explicitly set to IsDataAction False, the other
        ' being Main_ExtViewFileFolderButton. Its group is Quotes rather than Jobs.
        Main_EditQuoteButton = New Buttons.Button With {.Caption = "&Quote >>", .Name = "EditQuote", .Height = 23, .IsDataAction = False}
        Main_EditQuoteButton.ControlPermissions.SecurityGroup = "Quotes"

        ' Select is IsDataAction True and View is False, yet both belong to Jobs. Select, View and
        ' the File Location box below share the same group.
        Main_FileLocationSelectorButton = New Buttons.Button With {.Caption = "S&elect >>", .Name = "FileLocationSelector", .Height = 23, .IsDataAction = True}
        Main_FileLocationSelectorButton.ControlPermissions.SecurityGroup = "Jobs"

        Main_ExtViewFileFolderButton = New Buttons.Button With {.Caption = "V&iew >>", .Name = "ExtViewFileFolder", .Height = 23, .IsDataAction = False}
        Main_ExtViewFileFolderButton.ControlPermissions.SecurityGroup = "Jobs"

        ' The Bill of Materials caption also names its own security group, so this button's
        ' permission is checked against a group other than Jobs. The ampersand makes B its access
        ' key.
        Main_ViewJobProductButton = New Buttons.Button With {.Caption = "&Bill of Materials >>", .Name = "ViewJobProduct", .Height = 23, .IsDataAction = True}
        Main_ViewJobProductButton.ControlPermissions.SecurityGroup = "Bill of Materials"

        'Main Fields
        AddedByUserDisplayNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "AddedByUserDisplayNameTextBox", .Height = 23}
        ' Setting the group and then the design permission type is the pattern every field editor
        ' follows. Labels receive only the group.
        AddedByUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Jobs"
        ' View is set on AddedBy, AddedDateTime, CompletionDate, FileLocation, JobNo,
        ' JobStatusName, QuoteNoText, QuotePrice and TotalOptionPriceExcVAT. Every other field
        ' here is given Edit.
        AddedByUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.View

        ' Labels get a caption and a security group but no Name and no design permission type. Any
        ' permission logic that keys on Name therefore finds them only through their partner
        ' field.
        AddedByUserDisplayNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Added By:"}
        AddedByUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' "dd MMM yyyy HH:mm" gives a two-digit day, a short month name, a four-digit year and a
        ' 24-hour time. Day 5 of March at 14:07 shows as 05 Mar, the year, then 14:07. The month
        ' name follows the current culture.
        AddedDateTimeTextBox = New TextBoxes.MaskedDateTimeTextBox(Of DateTime?) With {.Name = "AddedDateTimeTextBox", .FormatString = "dd MMM yyyy HH:mm", .Height = 23}
        AddedDateTimeTextBox.ControlPermissions.SecurityGroup = "Jobs"
        AddedDateTimeTextBox.ControlPermissions.DesignPermissionType = PermissionType.View

        AddedDateTimeTextBox_Label = New Controls.Labels.Label With {.Caption = "On:"}
        AddedDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' Combo boxes are created without items or a data source. Each must be populated before
        ' the user can pick a value.
        BuildTypeIDComboBox = New ComboBoxes.ComboBox With {.Name = "BuildTypeIDComboBox", .Height = 23}
        BuildTypeIDComboBox.ControlPermissions.SecurityGroup = "Jobs"
        BuildTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit

        BuildTypeIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Build Type:"}
        BuildTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        CabTypeIDComboBox = New ComboBoxes.ComboBox With {.Name = "CabTypeIDComboBox", .Height = 23}
        CabTypeIDComboBox.ControlPermissions.SecurityGroup = "Jobs"
        CabTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit

        CabTypeIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Cab Type:"}
        CabTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' MaxLength limits typed input to 25 characters here and to 50 for ChassisNo and PORef. No
        ' other text box in this constructor sets a MaxLength.
        ChassisColourTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ChassisColourTextBox", .MaxLength = 25, .Height = 23}
        ChassisColourTextBox.ControlPermissions.SecurityGroup = "Jobs"
        ChassisColourTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        ChassisColourTextBox_Label = New Controls.Labels.Label With {.Caption = "Cab Colour:"}
        ChassisColourTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ChassisNoTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ChassisNoTextBox", .MaxLength = 50, .Height = 23}
        ChassisNoTextBox.ControlPermissions.SecurityGroup = "Jobs"
        ChassisNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        ChassisNoTextBox_Label = New Controls.Labels.Label With {.Caption = "Chassis No:"}
        ChassisNoTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' Client and Job By are the only two controls marked IsRequired. Their captions end with "
        ' *" so the user sees the requirement; the other combos leave it unset.
        ClientIDComboBox = New ComboBoxes.ComboBox With {.Name = "ClientIDComboBox", .IsRequired = True, .Height = 23}
        ClientIDComboBox.ControlPermissions.SecurityGroup = "Jobs"
        ClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        ClientIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Client: *"}
        ClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' A date-only format, unlike AddedDateTime. With View as its design permission, its
        ' caption reads Invoiced.
        CompletionDateTextBox = New TextBoxes.MaskedDateTimeTextBox(Of DateTime?) With {.Name = "CompletionDateTextBox", .FormatString = "dd MMM yyyy", .Height = 23}
        CompletionDateTextBox.ControlPermissions.SecurityGroup = "Jobs"
        CompletionDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
        CompletionDateTextBox_Label = New Controls.Labels.Label With {.Caption = "Invoiced:"}
        CompletionDateTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        EndClientIDComboBox = New ComboBoxes.ComboBox With {.Name = "EndClientIDComboBox", .Height = 23}
        EndClientIDComboBox.ControlPermissions.SecurityGroup = "Jobs"
        EndClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        EndClientIDComboBox_Label = New Controls.Labels.Label With {.Caption = "End User:"}
        EndClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' The path box is View while the Select and View buttons created above are in the same
        ' Jobs group.
        FileLocationTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "FileLocationTextBox", .Height = 23}
        FileLocationTextBox.ControlPermissions.SecurityGroup = "Jobs"
        FileLocationTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
        FileLocationTextBox_Label = New Controls.Labels.Label With {.Caption = "File Location:"}
        FileLocationTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' The D suffix makes 100000000000D a Decimal literal, here 10^11, so the range is 0 to
        ' 10^11. Format "g" gives the shortest general form: 7.5 shows as 7.5 and 12 as 12, with
        ' no padded decimals.
        GVWTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "GVWTextBox", .MinValue = 0, .MaxValue = 100000000000D, .FormatString = "g", .Height = 23}
        GVWTextBox.ControlPermissions.SecurityGroup = "Jobs"
        GVWTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        GVWTextBox_Label = New Controls.Labels.Label With {.Caption = "GVW (tonnes):"}
        GVWTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        HeightDimensionTypeIDComboBox = New ComboBoxes.ComboBox With {.Name = "HeightDimensionTypeIDComboBox", .Height = 23}
        HeightDimensionTypeIDComboBox.ControlPermissions.SecurityGroup = "Jobs"
        HeightDimensionTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        ' The caption "Type:" is used for the height, length and width dimension type combos
        ' alike. Only the property and Name distinguish the three in code.
        HeightDimensionTypeIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Type:"}
        HeightDimensionTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' Both the check box and its label use the Job Next group instead of Jobs. They are the
        ' only field pair with a different group.
        IsNextJobBatchCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsNextJobBatchCheckBox", .Height = 23}
        IsNextJobBatchCheckBox.ControlPermissions.SecurityGroup = "Job Next"
        IsNextJobBatchCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        IsNextJobBatchCheckBox_Label = New Controls.Labels.Label With {.Caption = "Next Job Batch:"}
        IsNextJobBatchCheckBox_Label.ControlPermissions.SecurityGroup = "Job Next"

        IsReadyToPurchaseCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsReadyToPurchaseCheckBox", .Height = 23}
        IsReadyToPurchaseCheckBox.ControlPermissions.SecurityGroup = "Jobs"
        IsReadyToPurchaseCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        IsReadyToPurchaseCheckBox_Label = New Controls.Labels.Label With {.Caption = "Ready To Purchase:"}
        IsReadyToPurchaseCheckBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' The three check boxes follow the same two-line permission pattern as the text fields,
        ' with no extra settings beyond name and height.
        IsVehicleOnSiteCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsVehicleOnSiteCheckBox", .Height = 23}
        IsVehicleOnSiteCheckBox.ControlPermissions.SecurityGroup = "Jobs"
        IsVehicleOnSiteCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        IsVehicleOnSiteCheckBox_Label = New Controls.Labels.Label With {.Caption = "Vehicle On Site?:"}
        IsVehicleOnSiteCheckBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' Required like ClientIDComboBox. Its label carries the same " *" marker.
        JobByUIDComboBox = New ComboBoxes.ComboBox With {.Name = "JobByUIDComboBox", .IsRequired = True, .Height = 23}
        JobByUIDComboBox.ControlPermissions.SecurityGroup = "Jobs"
        JobByUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        JobByUIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Job By: *"}
        JobByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' JobNo is View with format "d0", which prints an integer with no group separators: 12345
        ' shows as 12345. The "n0" format used for NoOfAxles would show 12,345 under a
        ' comma-grouping culture.
        JobNoTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "JobNoTextBox", .FormatString = "d0", .Height = 23}
        JobNoTextBox.ControlPermissions.SecurityGroup = "Jobs"
        JobNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
        JobNoTextBox_Label = New Controls.Labels.Label With {.Caption = "Job No:"}
        JobNoTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' "c2" formats as currency with two decimals using the current culture: 1234.5 shows as
        ' 1,234.50 with that culture's currency symbol. The range 0 to 1000000000000D (10^12) is
        ' ten times GVW's upper bound.
        JobPriceTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "JobPriceTextBox", .MinValue = 0, .MaxValue = 1000000000000D, .FormatString = "c2", .Height = 23}
        JobPriceTextBox.ControlPermissions.SecurityGroup = "Jobs"
        JobPriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        JobPriceTextBox_Label = New Controls.Labels.Label With {.Caption = "Current Price:"}
        JobPriceTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' JobStatusName is View, so the status is shown but cannot be edited here. The job card
        ' buttons are the controls in this class that carry completion and cancel actions.
        JobStatusNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "JobStatusNameTextBox", .Height = 23}
        JobStatusNameTextBox.ControlPermissions.SecurityGroup = "Jobs"
        JobStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
        JobStatusNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Job Status:"}
        JobStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        LengthDimensionTypeIDComboBox = New ComboBoxes.ComboBox With {.Name = "LengthDimensionTypeIDComboBox", .Height = 23}
        LengthDimensionTypeIDComboBox.ControlPermissions.SecurityGroup = "Jobs"
        LengthDimensionTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        LengthDimensionTypeIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Type:"}
        LengthDimensionTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ManufacturerIDComboBox = New ComboBoxes.ComboBox With {.Name = "ManufacturerIDComboBox", .Height = 23}
        ManufacturerIDComboBox.ControlPermissions.SecurityGroup = "Jobs"
        ManufacturerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        ManufacturerIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Manufacturer:"}
        ManufacturerIDComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' MaxValue 2000000000 fits in Integer because it is below Int32.MaxValue, 2,147,483,647.
        ' Anything near that maximum would overflow on this type argument. Format "n0" groups
        ' thousands with no decimals.
        NoOfAxlesTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "NoOfAxlesTextBox", .MinValue = 0, .MaxValue = 2000000000, .FormatString = "n0", .Height = 23}
        NoOfAxlesTextBox.ControlPermissions.SecurityGroup = "Jobs"
        NoOfAxlesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        NoOfAxlesTextBox_Label = New Controls.Labels.Label With {.Caption = "No Of Axles:"}
        NoOfAxlesTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' Notes and AdditionalNotes are the only multi-line text boxes, yet both start at height
        ' 23 like the single-line ones.
        NotesTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "NotesTextBox", .IsMultiLine = True, .Height = 23}
        NotesTextBox.ControlPermissions.SecurityGroup = "Jobs"
        NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        NotesTextBox_Label = New Controls.Labels.Label With {.Caption = "Notes:"}
        NotesTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        PORefTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "PORefTextBox", .MaxLength = 50, .Height = 23}
        PORefTextBox.ControlPermissions.SecurityGroup = "Jobs"
        PORefTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        PORefTextBox_Label = New Controls.Labels.Label With {.Caption = "PO Ref:"}
        PORefTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' "d0" is used instead of "n0" so that a year such as 2019 shows as 2019, not 2,019. The
        ' range is the same 0 to 2000000000 as NoOfAxles.
        ProductionYearTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "ProductionYearTextBox", .MinValue = 0, .MaxValue = 2000000000, .FormatString = "d0", .Height = 23}
        ProductionYearTextBox.ControlPermissions.SecurityGroup = "Jobs"
        ProductionYearTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        ProductionYearTextBox_Label = New Controls.Labels.Label With {.Caption = "Production Year:"}
        ProductionYearTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' Quote number and quoted price are both View. They carry the quote's values alongside the
        ' editable Current Price.
        QuoteNoTextTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "QuoteNoTextTextBox", .Height = 23}
        QuoteNoTextTextBox.ControlPermissions.SecurityGroup = "Jobs"
        QuoteNoTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
        QuoteNoTextTextBox_Label = New Controls.Labels.Label With {.Caption = "From Quote No:"}
        QuoteNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' QuotePrice and TotalOptionPriceExcVAT format as "c2" but set no MinValue or MaxValue,
        ' unlike the editable JobPrice.
        QuotePriceTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "QuotePriceTextBox", .FormatString = "c2", .Height = 23}
        QuotePriceTextBox.ControlPermissions.SecurityGroup = "Jobs"
        QuotePriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
        QuotePriceTextBox_Label = New Controls.Labels.Label With {.Caption = "Quoted Price:"}
        QuotePriceTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' CDate parses each bound with the current culture. Because day and month are both 01, it
        ' yields the first of January under either day-month or month-day order. "dd/MM/yyyy"
        ' shows day 5 of March as 05/03 followed by the year.
        StartDateDatePicker = New Controls.DateTimePickers.DatePicker With {.Name = "StartDateDatePicker", .MinValue = CDate("01/01/2000"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd/MM/yyyy", .Height = 23}
        StartDateDatePicker.ControlPermissions.SecurityGroup = "Jobs"
        StartDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Edit
        StartDateDatePicker_Label = New Controls.Labels.Label With {.Caption = "Start Date:"}
        StartDateDatePicker_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' The same bounds and format as StartDate. Nothing here ties the target date to the start
        ' date, so a target earlier than the start is not prevented at this level.
        TargetCompletionDateDatePicker = New Controls.DateTimePickers.DatePicker With {.Name = "TargetCompletionDateDatePicker", .MinValue = CDate("01/01/2000"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd/MM/yyyy", .Height = 23}
        TargetCompletionDateDatePicker.ControlPermissions.SecurityGroup = "Jobs"
        TargetCompletionDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Edit
        TargetCompletionDateDatePicker_Label = New Controls.Labels.Label With {.Caption = "Completion Date Target:"}
        TargetCompletionDateDatePicker_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' View-only and formatted like the price column of the option grid below, which carries
        ' the Sum summary.
        TotalOptionPriceExcVATTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TotalOptionPriceExcVATTextBox", .FormatString = "c2", .Height = 23}
        TotalOptionPriceExcVATTextBox.ControlPermissions.SecurityGroup = "Jobs"
        TotalOptionPriceExcVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
        TotalOptionPriceExcVATTextBox_Label = New Controls.Labels.Label With {.Caption = "Total Option Price:"}
        TotalOptionPriceExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' Height, length and width share one setup: Decimal, 0 to 10^11 and "n0". "n0" shows no
        ' decimals, so 2500.6 displays as 2,501 under a comma-grouping culture, and the caption
        ' gives the unit as millimetres.
        VehicleHeightTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "VehicleHeightTextBox", .MinValue = 0, .MaxValue = 100000000000D, .FormatString = "n0", .Height = 23}
        VehicleHeightTextBox.ControlPermissions.SecurityGroup = "Jobs"
        VehicleHeightTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        VehicleHeightTextBox_Label = New Controls.Labels.Label With {.Caption = "Height (mm):"}
        VehicleHeightTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        VehicleLengthTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "VehicleLengthTextBox", .MinValue = 0, .MaxValue = 100000000000D, .FormatString = "n0", .Height = 23}
        VehicleLengthTextBox.ControlPermissions.SecurityGroup = "Jobs"
        VehicleLengthTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        VehicleLengthTextBox_Label = New Controls.Labels.Label With {.Caption = "Length (mm):"}
        VehicleLengthTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        VehicleWidthTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "VehicleWidthTextBox", .MinValue = 0, .MaxValue = 100000000000D, .FormatString = "n0", .Height = 23}
        VehicleWidthTextBox.ControlPermissions.SecurityGroup = "Jobs"
        VehicleWidthTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        VehicleWidthTextBox_Label = New Controls.Labels.Label With {.Caption = "Width (mm):"}
        VehicleWidthTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' The width dimension type combo pairs with VehicleWidthTextBox the same way the height
        ' and length combos pair with theirs. Its caption is again just "Type:".
        WidthDimensionTypeIDComboBox = New ComboBoxes.ComboBox With {.Name = "WidthDimensionTypeIDComboBox", .Height = 23}
        WidthDimensionTypeIDComboBox.ControlPermissions.SecurityGroup = "Jobs"
        WidthDimensionTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        WidthDimensionTypeIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Type:"}
        WidthDimensionTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' Contact and Model are plain Edit combos in Jobs, with no IsRequired, so a job can be
        ' saved without them as far as this class is concerned.
        ClientContactIDComboBox = New ComboBoxes.ComboBox With {.Name = "ClientContactIDComboBox", .Height = 23}
        ClientContactIDComboBox.ControlPermissions.SecurityGroup = "Jobs"
        ClientContactIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        ClientContactIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Contact:"}
        ClientContactIDComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        VehicleModelIDComboBox = New ComboBoxes.ComboBox With {.Name = "VehicleModelIDComboBox", .Height = 23}
        VehicleModelIDComboBox.ControlPermissions.SecurityGroup = "Jobs"
        VehicleModelIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        VehicleModelIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Model:"}
        VehicleModelIDComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' The caption reads Miscellaneous while the property is AdditionalNotes; code refers to it
        ' by the property name.
        AdditionalNotesTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "AdditionalNotesTextBox", .IsMultiLine = True, .Height = 23}
        AdditionalNotesTextBox.ControlPermissions.SecurityGroup = "Jobs"
        AdditionalNotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        AdditionalNotesTextBox_Label = New Controls.Labels.Label With {.Caption = "Miscellaneous:"}
        AdditionalNotesTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        ' These Shared properties belong to the type, not to this instance, so each new Fields
        ' object overwrites the definitions made by any earlier one. The first six columns are
        ' hidden Text bookkeeping columns named by literals. Only COLUMN_ERRORBUTTON has a width,
        ' 21, and is pinned to the left.
        JobItemGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        JobItemGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        JobItemGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        JobItemGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        JobItemGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        JobItemGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The job and item ids are hidden Numeric columns named by the JobItem.Fields constants.
        ' Their names must match the data the grid is bound to.
        JobItemGrid_Columns.JobID = New GridColumn(JobItem.Fields.JOBID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        JobItemGrid_Columns.JobItemID = New GridColumn(JobItem.Fields.JOBITEMID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only visible data column besides Notes. It is a ComboBox whose lookup is described
        ' by ItemType's id and name field constants, and it takes the Jobs group for permission
        ' checks.
        JobItemGrid_Columns.ItemTypeID = New GridColumn(JobItem.Fields.ITEMTYPEID, ColumnType.ComboBox, "Item Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, ZALRONOR.Common.DAL.Silos.ItemType.Fields.ITEMTYPEID, ZALRONOR.Common.DAL.Silos.ItemType.Fields.ITEMTYPENAME, Nothing, Nothing, Nothing, Nothing)
        ' An editable Text column captioned Notes. It passes 250 where the option grid's
        ' Description passes 200.
        JobItemGrid_Columns.Notes = New GridColumn(JobItem.Fields.NOTES, ColumnType.Text, "Notes", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 250, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The delete column's name is a literal prefixed with the grid name rather than a field
        ' constant, so it maps to no data field. It is a Button captioned X, 21 wide and pinned
        ' right, mirroring the error button pinned left.
        JobItemGrid_Columns.DeleteButton = New GridColumn("JOBITEMGRID_DELETEBUTTON", ColumnType.Button, "X", 21, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The Grid receives the structure's type, not column values, so the Shared properties
        ' above must be assigned before this line for anything that reads them from the type while
        ' the Grid is built. JOBITEMID is passed here as well as backing the hidden JobItemID
        ' column.
        JobItemGrid = New Grid("JobItemGrid", GetType(JobItemGrid_Columns), JobItem.Fields.JOBITEMID, PermissionType.Edit, False, False, False, False, False, False, "Jobs", True, Nothing, Nothing, Nothing, False, False)

        ' Same six hidden bookkeeping columns as the item grid, reassigned into the option grid's
        ' own structure. Each grid reads its own copies.
        JobOptionGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        JobOptionGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        JobOptionGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        JobOptionGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        JobOptionGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        JobOptionGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Hidden Numeric ids named by the JobOption.Fields constants, matching the key passed to
        ' the option Grid below.
        JobOptionGrid_Columns.JobID = New GridColumn(JobOption.Fields.JOBID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        JobOptionGrid_Columns.JobOptionID = New GridColumn(JobOption.Fields.JOBOPTIONID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Option No is View with a fixed width of 60 and is right-aligned. Description and price
        ' beside it are Edit.
        JobOptionGrid_Columns.OptionNo = New GridColumn(JobOption.Fields.OPTIONNO, ColumnType.Numeric, "Option No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' The Notes field is shown under the caption Description.
        JobOptionGrid_Columns.Notes = New GridColumn(JobOption.Fields.NOTES, ColumnType.Text, "Description", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 200, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The vbCrLf splits the caption into two lines, "Price" and "Exc VAT", in a 90-wide
        ' right-aligned column. ColumnSummaryType.Sum with "c2" totals the column: options priced
        ' 100 and 250.5 give a summary shown as 350.50 in the current currency format.
        JobOptionGrid_Columns.PriceExcVAT = New GridColumn(JobOption.Fields.PRICEEXCVAT, ColumnType.Numeric, "Price" & vbCrLf & "Exc VAT", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 1000000000000L, "Jobs", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' A Button column captioned X, 21 wide and pinned right. Its literal name is prefixed with
        ' JOBOPTIONGRID so it stays distinct from the item grid's delete column.
        JobOptionGrid_Columns.DeleteButton = New GridColumn("JOBOPTIONGRID_DELETEBUTTON", ColumnType.Button, "X", 21, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Built from the option structure's type after all its columns are set, with JOBOPTIONID
        ' passed as in the item grid.
        JobOptionGrid = New Grid("JobOptionGrid", GetType(JobOptionGrid_Columns), JobOption.Fields.JOBOPTIONID, PermissionType.Edit, False, False, False, False, False, False, "Jobs", True, Nothing, Nothing, Nothing, False, False)

        ' The four tabs must already exist, which holds because each was assigned earlier in this
        ' constructor. The second argument is the literal "Main", matching MainTab's Name.
        Tabs = New TabStrip(New List(Of Tab)({MainTab, JobItemTab, JobOptionTab, JobCardTab}), "Main")
        ' The key handlers are attached only after the strip exists, using the configuration
        ' stored at the start.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' A Structure used only as a holder of Shared properties. No instance is created here; the
    ''' grid gets only GetType of it. The hidden bookkeeping columns come first, then the ids, then
    ''' the visible columns and the delete button.
    ''' </summary>
    Friend Structure JobItemGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property JobID As GridColumn
        Public Shared Property JobItemID As GridColumn
        Public Shared Property ItemTypeID As GridColumn
        Public Shared Property Notes As GridColumn
        Public Shared Property DeleteButton As GridColumn

    End Structure

    ''' <summary>
    ''' Mirrors JobItemGrid_Columns, with OptionNo and PriceExcVAT in place of ItemTypeID. It has
    ''' the same type-wide sharing, so every Fields instance writes into these same properties.
    ''' </summary>
    Friend Structure JobOptionGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property JobID As GridColumn
        Public Shared Property JobOptionID As GridColumn
        Public Shared Property OptionNo As GridColumn
        Public Shared Property Notes As GridColumn
        Public Shared Property PriceExcVAT As GridColumn
        Public Shared Property DeleteButton As GridColumn

    End Structure

End Class

End Namespace
