' Builds the full set of controls for an editor screen that logs a contact with a client: header
' labels, Close, Save and Delete buttons, a "Now" completion button, and captioned inputs for
' logging, action, completion, priority, subject, notes, client and contact. The constructor
' creates every control, stores each one in an auto-implemented property, and places each under
' the "Clients" security group. Inputs also get a design permission type, and required inputs pair
' IsRequired with a caption ending in " *". Other code reads the controls through these properties
' after construction, some via IFields and the rest via the concrete class.
#Region "Imports"

Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.GroupBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.ToolStrip
Imports RalnoRo.WinForms.Helpers

#End Region

Namespace ContactLog_Client.Editor

    Public Class Fields
        Implements IFields

#Region "Top Level"

        ''' <summary>
        ''' Holds the configuration passed to the constructor; being ReadOnly, it can only be set
        ''' there.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Starts at 3913, but as a settable nullable IFields property, callers can replace or
        ''' clear it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 3913 Implements IFields.AppScreenID
        ''' <summary>
        ''' ClientID and ContactLogID start as Nothing, and nothing in this class assigns them, so
        ''' they stay Nothing until set from outside.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        Public Property ContactLogID As Integer? = Nothing

#End Region

#Region "Main"

        ''' <summary>
        ''' Each control is created in the constructor, so every property below is non-null once the
        ''' object exists, except HeaderPanelUserInfoLabel.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            ' Close is not marked IsDataAction and gets no security group, unlike Save and Delete.
            ' The permission rules applied to data actions therefore do not touch it.
            Dim cancelButton = New Button() With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}

            ' Save and Delete share the same settings: data action, height 29, no default tab
            ' stop, and the "Clients" security group.
            Dim saveButton = New Button() With {.IsDataAction = True,
                                                    .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            saveButton.ControlPermissions.SecurityGroup = "Clients"

            Dim deleteButton = New Button() With {.IsDataAction = True,
                                                    .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
            deleteButton.ControlPermissions.SecurityGroup = "Clients"

            ' The title has a fixed caption in 14pt white. The subtitle is 12pt yellow with no
            ' caption here, so its text must be supplied later.
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Contact Log (Client)"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

            MainCancelButton = cancelButton
            MainSaveButton = saveButton
            MainDeleteButton = deleteButton
            ' Height 23 matches the input rows rather than the 29 of the main buttons. The "&"
            ' makes W the access key, and this is the only button given a Name.
            Main_CompleteContactLogButton = New Button() With {.Caption = "No&w", .Name = "CompleteContactLog", .Height = 23, .IsDataAction = True}
            Main_CompleteContactLogButton.ControlPermissions.SecurityGroup = "Clients"

            ' Each input follows the same pattern: Name equals the property name, height 23, the
            ' "Clients" group, and Editable design permission. Its caption label gets only the
            ' security group.
            ActionByUIDComboBox = New ComboBox With {.Name = "ActionByUIDComboBox", .Height = 23}
            ActionByUIDComboBox.ControlPermissions.SecurityGroup = "Clients"
            ActionByUIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            ActionByUIDComboBox_Label = New Label With {.Caption = "Action By:"}
            ActionByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' Both CDate strings have 01 for day and month, so they give 1 January 2000 and 1
            ' January 2050 whichever of day or month the culture reads first. With "dd/MM/yyyy", 5
            ' March 2021 displays as 05/03/2021.
            ActionDateDatePicker = New DatePicker With {.Name = "ActionDateDatePicker", .MinValue = CDate("01/01/2000"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd/MM/yyyy", .Height = 23}
            ActionDateDatePicker.ControlPermissions.SecurityGroup = "Clients"
            ActionDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            ActionDateDatePicker_Label = New Label With {.Caption = "Action Date:"}
            ActionDateDatePicker_Label.ControlPermissions.SecurityGroup = "Clients"

            ActionPriorityIDComboBox = New ComboBox With {.Name = "ActionPriorityIDComboBox", .Height = 23}
            ActionPriorityIDComboBox.ControlPermissions.SecurityGroup = "Clients"
            ActionPriorityIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            ActionPriorityIDComboBox_Label = New Label With {.Caption = "Priority:"}
            ActionPriorityIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' Logged By, Log Date, Notes and Subject are the only inputs with IsRequired = True,
            ' and only their captions end in " *". Keep the flag and the star in step when
            ' changing either.
            AddedByUIDComboBox = New ComboBox With {.Name = "AddedByUIDComboBox", .IsRequired = True, .Height = 23}
            AddedByUIDComboBox.ControlPermissions.SecurityGroup = "Clients"
            AddedByUIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            AddedByUIDComboBox_Label = New Label With {.Caption = "Logged By: *"}
            AddedByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' Unlike the date-only action picker, this control includes the time. "HH" is a
            ' 24-hour clock, so 2:30 pm shows as 14:30, and the range bounds are midnight of the
            ' same two dates.
            AddedDateTimeDateTimePicker = New DateTimePicker With {.Name = "AddedDateTimeDateTimePicker", .IsRequired = True, .MinValue = CDate("01/01/2000 00:00"), .MaxValue = CDate("01/01/2050 00:00"), .FormatString = "dd/MM/yyyy HH:mm", .Height = 23}
            AddedDateTimeDateTimePicker.ControlPermissions.SecurityGroup = "Clients"
            AddedDateTimeDateTimePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            AddedDateTimeDateTimePicker_Label = New Label With {.Caption = "Log Date: *"}
            AddedDateTimeDateTimePicker_Label.ControlPermissions.SecurityGroup = "Clients"

            CompletedByUIDComboBox = New ComboBox With {.Name = "CompletedByUIDComboBox", .Height = 23}
            CompletedByUIDComboBox.ControlPermissions.SecurityGroup = "Clients"
            CompletedByUIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            CompletedByUIDComboBox_Label = New Label With {.Caption = "Completed By:"}
            CompletedByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' Same range and format as the log date, but not required, so a log can exist without
            ' completion details.
            CompletedDateTimeDateTimePicker = New DateTimePicker With {.Name = "CompletedDateTimeDateTimePicker", .MinValue = CDate("01/01/2000 00:00"), .MaxValue = CDate("01/01/2050 00:00"), .FormatString = "dd/MM/yyyy HH:mm", .Height = 23}
            CompletedDateTimeDateTimePicker.ControlPermissions.SecurityGroup = "Clients"
            CompletedDateTimeDateTimePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            CompletedDateTimeDateTimePicker_Label = New Label With {.Caption = "Completed Date:"}
            CompletedDateTimeDateTimePicker_Label.ControlPermissions.SecurityGroup = "Clients"

            ' Multi-line is on while the height stays at 23, the same as single-line inputs.
            NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox", .IsRequired = True, .IsMultiLine = True, .Height = 23}
            NotesTextBox.ControlPermissions.SecurityGroup = "Clients"
            NotesTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            NotesTextBox_Label = New Label With {.Caption = "Notes: *"}
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' MaxLength 50 caps the subject at 50 characters while typing; the Notes box above
            ' sets no such limit.
            SubjectTextBox = New NonMaskedTextBox With {.Name = "SubjectTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
            SubjectTextBox.ControlPermissions.SecurityGroup = "Clients"
            SubjectTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            SubjectTextBox_Label = New Label With {.Caption = "Subject: *"}
            SubjectTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' Not marked required, because the user cannot edit this box.
            ClientNameTextBox = New NonMaskedTextBox With {.Name = "ClientNameTextBox", .Height = 23}
            ClientNameTextBox.ControlPermissions.SecurityGroup = "Clients"
            ' Unlike the other inputs, which use Editable, the client name is shown read only.
            ClientNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            ClientNameTextBox_Label = New Label With {.Caption = "Client:"}
            ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' The contact selection is optional: it has no IsRequired flag and no star in its
            ' caption.
            ContactIDComboBox = New ComboBox With {.Name = "ContactIDComboBox", .Height = 23}
            ContactIDComboBox.ControlPermissions.SecurityGroup = "Clients"
            ContactIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            ContactIDComboBox_Label = New Label With {.Caption = "Contact:"}
            ContactIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"
        End Sub


        Public Property HeaderPanelTitleLabel() As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel() As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Not assigned in the constructor, so it is Nothing until other code sets it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel() As Label Implements IFields.HeaderPanelUserInfoLabel


        Public Property MainSaveButton() As Button Implements IFields.MainSaveButton
        Public Property MainCancelButton() As Button Implements IFields.MainCancelButton
        Public Property MainDeleteButton() As Button Implements IFields.MainDeleteButton
        ''' <summary>
        ''' Not part of IFields, unlike the three main buttons above, so code that reaches it needs
        ''' the concrete Fields type.
        ''' </summary>
        Public Property Main_CompleteContactLogButton() As Button


        ''' <summary>
        ''' None of the input or label properties from here down implement IFields members; only the
        ''' header labels and main buttons are visible through the interface.
        ''' </summary>
        Public Property ActionByUIDComboBox_Label() As Label
        Public Property ActionByUIDComboBox() As ComboBox
        Public Property ActionDateDatePicker_Label() As Label
        Public Property ActionDateDatePicker() As DatePicker
        Public Property ActionPriorityIDComboBox_Label() As Label
        Public Property ActionPriorityIDComboBox() As ComboBox
        Public Property AddedByUIDComboBox_Label() As Label
        Public Property AddedByUIDComboBox() As ComboBox
        Public Property AddedDateTimeDateTimePicker_Label() As Label
        Public Property AddedDateTimeDateTimePicker() As DateTimePicker
        Public Property CompletedByUIDComboBox_Label() As Label
        Public Property CompletedByUIDComboBox() As ComboBox
        Public Property CompletedDateTimeDateTimePicker_Label() As Label
        Public Property CompletedDateTimeDateTimePicker() As DateTimePicker
        Public Property NotesTextBox_Label() As Label
        Public Property NotesTextBox() As NonMaskedTextBox
        Public Property SubjectTextBox_Label() As Label
        Public Property SubjectTextBox() As NonMaskedTextBox
        Public Property ClientNameTextBox_Label() As Label
        Public Property ClientNameTextBox() As NonMaskedTextBox
        Public Property ContactIDComboBox_Label() As Label
        Public Property ContactIDComboBox() As ComboBox

#End Region

    End Class

End Namespace
