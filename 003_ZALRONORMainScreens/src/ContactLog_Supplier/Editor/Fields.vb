' Builds the controls for a supplier contact-log editor and exposes them as properties for other
' code to lay out and bind. The constructor creates every control in one pass. It gives each one a
' caption or name, a height, and the "Clients" security group. Each input control is marked
' Editable, except the supplier name, which is ReadOnly. The header, the main buttons and the
' screen ID are reached through IFields. The log's own inputs, the complete button and the two
' record IDs are public properties of this class only.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace ContactLog_Supplier.Editor

    ''' <summary>
    ''' Holds only references to controls and two nullable IDs. No event handlers or data loading
    ''' are wired up here, so any behaviour must come from the code that consumes these properties.
    ''' </summary>
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration


        ''' <summary>
        ''' The configuration is stored but never read in this class. After construction, every
        ''' property is populated except HeaderPanelUserInfoLabel, ContactLogID and SupplierID.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' Only the title gets a fixed caption. The subtitle is created empty, in a smaller
            ' font and yellow, so its text has to be set later.
            HeaderPanelTitleLabel = New Label() With{.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Contact Log (Supplier)"}
            HeaderPanelSubTitleLabel = New Label() With{.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

            ' Close is the one main button without IsDataAction and without a security group. The
            ' three main buttons all share height 29 and DefaultTabStop False.
            MainCancelButton = New Button() With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Clients"

            MainDeleteButton = New Button() With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
            MainDeleteButton.ControlPermissions.SecurityGroup = "Clients"

            ' This button is not part of IFields, so only code that knows this concrete class can
            ' reach it. It uses the field-row height of 23 rather than 29, and it leaves
            ' DefaultTabStop at whatever the Button default is.
            Main_CompleteContactLogButton = New Button() With {.Caption ="No&w", .Name = "CompleteContactLog", .Height = 23, .IsDataAction = True}
            Main_CompleteContactLogButton.ControlPermissions.SecurityGroup = "Clients"

            ' Each input follows the same pattern: a named control, then the "Clients" group and
            ' Editable design permission on the control, then a label in the same group. Labels
            ' get no DesignPermissionType.
            ActionByUIDComboBox = New ComboBox() With {.Name = "ActionByUIDComboBox", .Height = 23}
            ActionByUIDComboBox.ControlPermissions.SecurityGroup = "Clients"
            ActionByUIDComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
            ActionByUIDComboBox_Label = New Label() With {.Caption = "Action By:"}
            ActionByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' Dates show day first, so 5 March 2024 appears as 05/03/2024. The allowed range runs
            ' from 01/01/2000 to 01/01/2050.
            ActionDateDatePicker = New DatePicker() With {.Name = "ActionDateDatePicker", .MinValue = "01/01/2000", .MaxValue = "01/01/2050", .FormatString = "dd/MM/yyyy", .Height = 23}
            ActionDateDatePicker.ControlPermissions.SecurityGroup = "Clients"
            ActionDateDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
            ActionDateDatePicker_Label = New Label() With {.Caption = "Action Date:"}
            ActionDateDatePicker_Label.ControlPermissions.SecurityGroup = "Clients"

            ActionPriorityIDComboBox = New ComboBox() With {.Name = "ActionPriorityIDComboBox", .Height = 23}
            ActionPriorityIDComboBox.ControlPermissions.SecurityGroup = "Clients"
            ActionPriorityIDComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
            ActionPriorityIDComboBox_Label = New Label() With {.Caption = "Priority:"}
            ActionPriorityIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' Logged By, Log Date, Notes and Subject are the four inputs with IsRequired True.
            ' Their label captions end in " *" to match, so changing one without the other makes
            ' the screen disagree with itself.
            AddedByUIDComboBox = New ComboBox() With {.Name = "AddedByUIDComboBox", .IsRequired = True, .Height = 23}
            AddedByUIDComboBox.ControlPermissions.SecurityGroup = "Clients"
            AddedByUIDComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
            AddedByUIDComboBox_Label = New Label() With {.Caption = "Logged By: *"}
            AddedByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' The format adds a 24-hour time, so half past two in the afternoon on 5 March 2024
            ' shows as 05/03/2024 14:30. Both bounds are at midnight.
            AddedDateTimeDateTimePicker = New DateTimePicker() With {.Name = "AddedDateTimeDateTimePicker", .IsRequired = True, .MinValue = "01/01/2000 00:00", .MaxValue = "01/01/2050 00:00", .FormatString = "dd/MM/yyyy HH:mm", .Height = 23}
            AddedDateTimeDateTimePicker.ControlPermissions.SecurityGroup = "Clients"
            AddedDateTimeDateTimePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
            AddedDateTimeDateTimePicker_Label = New Label() With {.Caption = "Log Date: *"}
            AddedDateTimeDateTimePicker_Label.ControlPermissions.SecurityGroup = "Clients"

            CompletedByUIDComboBox = New ComboBox() With {.Name = "CompletedByUIDComboBox", .Height = 23}
            CompletedByUIDComboBox.ControlPermissions.SecurityGroup = "Clients"
            CompletedByUIDComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
            CompletedByUIDComboBox_Label = New Label() With {.Caption = "Completed By:"}
            CompletedByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' Same range and format as the log date, but not required, so a completion time may
            ' stay empty.
            CompletedDateTimeDateTimePicker = New DateTimePicker() With {.Name = "CompletedDateTimeDateTimePicker", .MinValue = "01/01/2000 00:00", .MaxValue = "01/01/2050 00:00", .FormatString = "dd/MM/yyyy HH:mm", .Height = 23}
            CompletedDateTimeDateTimePicker.ControlPermissions.SecurityGroup = "Clients"
            CompletedDateTimeDateTimePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
            CompletedDateTimeDateTimePicker_Label = New Label() With {.Caption = "Completed Date:"}
            CompletedDateTimeDateTimePicker_Label.ControlPermissions.SecurityGroup = "Clients"

            ' This control is multi-line but is given the same height of 23 as single-line fields.
            ' Any taller size must be applied by whatever lays it out.
            NotesTextBox = New NonMaskedTextBox() With {.Name = "NotesTextBox", .IsRequired = True, .IsMultiLine = True, .Height = 23}
            NotesTextBox.ControlPermissions.SecurityGroup = "Clients"
            NotesTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
            NotesTextBox_Label = New Label() With {.Caption = "Notes: *"}
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' Subject is capped at 50 characters, and it is the only text box here with a
            ' MaxLength.
            SubjectTextBox = New NonMaskedTextBox() With {.Name = "SubjectTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
            SubjectTextBox.ControlPermissions.SecurityGroup = "Clients"
            SubjectTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
            SubjectTextBox_Label = New Label() With {.Caption = "Subject: *"}
            SubjectTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ContactIDComboBox = New ComboBox() With {.Name = "ContactIDComboBox", .Height = 23}
            ContactIDComboBox.ControlPermissions.SecurityGroup = "Clients"
            ContactIDComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable
            ContactIDComboBox_Label = New Label() With {.Caption = "Contact:"}
            ContactIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' The supplier name is the one input whose design permission is ReadOnly instead of
            ' Editable.
            SupplierNameTextBox = New NonMaskedTextBox() With {.Name = "SupplierNameTextBox", .Height = 23}
            SupplierNameTextBox.ControlPermissions.SecurityGroup = "Clients"
            SupplierNameTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            SupplierNameTextBox_Label = New Label() With {.Caption = "Supplier:"}
            SupplierNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients"


        End Sub

        ''' <summary>
        ''' These three labels and the button properties below are the members the IFields interface
        ''' requires.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Fixed default value exposed through IFields.AppScreenID.
        ''' </summary>
        Public Property AppScreenID As Integer? = 3914 Implements IFields.AppScreenID

        Public Property MainSaveButton As Button Implements IFields.MainSaveButton
        Public Property MainCancelButton As Button Implements IFields.MainCancelButton
        Public Property MainDeleteButton As Button Implements IFields.MainDeleteButton
        Public Property Main_CompleteContactLogButton As Button

        ''' <summary>
        ''' Both IDs start as Nothing and nothing in this class assigns them, so code that opens the
        ''' editor must set them.
        ''' </summary>
        Public Property ContactLogID As Integer? = Nothing
        Public Property SupplierID As Integer? = Nothing
        ''' <summary>
        ''' Each input is paired with a property of the same name plus "_Label". The constructor
        ''' fills both halves of every pair.
        ''' </summary>
        Public Property ActionByUIDComboBox_Label As Label
        Public Property ActionByUIDComboBox As ComboBox
        Public Property ActionDateDatePicker_Label As Label
        Public Property ActionDateDatePicker As DatePicker
        Public Property ActionPriorityIDComboBox_Label As Label
        Public Property ActionPriorityIDComboBox As ComboBox
        Public Property AddedByUIDComboBox_Label As Label
        Public Property AddedByUIDComboBox As ComboBox
        Public Property AddedDateTimeDateTimePicker_Label As Label
        Public Property AddedDateTimeDateTimePicker As DateTimePicker
        Public Property CompletedByUIDComboBox_Label As Label
        Public Property CompletedByUIDComboBox As ComboBox
        Public Property CompletedDateTimeDateTimePicker_Label As Label
        Public Property CompletedDateTimeDateTimePicker As DateTimePicker
        Public Property NotesTextBox_Label As Label
        Public Property NotesTextBox As NonMaskedTextBox
        Public Property SubjectTextBox_Label As Label
        Public Property SubjectTextBox As NonMaskedTextBox
        Public Property ContactIDComboBox_Label As Label
        Public Property ContactIDComboBox As ComboBox
        Public Property SupplierNameTextBox_Label As Label
        Public Property SupplierNameTextBox As NonMaskedTextBox
    End Class

End Namespace
