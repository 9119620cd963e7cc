Imports System.ComponentModel
Imports RalnoRo.WinForms.Security

Namespace ErrorLog.Editor

    ''' <summary>
    ''' Creates and holds every control of the error log editor, plus the screen ID and record ID.
    ''' All are auto-properties, so each stays Nothing until the constructor assigns it. Only the
    ''' header labels, AppScreenID and MainCancelButton implement IFields. The other members are
    ''' reached through this class alone.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Set once from the constructor argument and never replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label _
            Implements IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label _
            Implements IFields.HeaderPanelSubTitleLabel

        ''' <summary>
        ''' New assigns no control to this property, unlike the title and subtitle labels.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label _
            Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Starts at a fixed value rather than Nothing, so the nullable holds a value from
        ''' construction on.
        ''' </summary>
        Public Property AppScreenID As Integer? = 774 Implements IFields.AppScreenID

        ''' <summary>
        ''' The only button New creates. It fills the interface's cancel slot but is captioned
        ''' Close, with the &amp; making C its access key.
        ''' </summary>
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button _
            Implements IFields.MainCancelButton
        ''' <summary>
        ''' A record key with no control of its own. It starts as Nothing and is not part of
        ''' IFields.
        ''' </summary>
        Public Property ErrorLogID As Integer? = Nothing

        Public Property ErrorDateTimeTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Declared with Date? while New builds it with DateTime?. In VB both name System.DateTime,
        ''' so the types match.
        ''' </summary>
        Public Property ErrorDateTimeTextBox As _
            RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
        Public Property ErrorNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Shown with the d0 format. As a .NET numeric format, d0 writes 12345 as 12345 with no
        ''' group separators, unlike ExecutionTimeTextBox.
        ''' </summary>
        Public Property ErrorNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property ErrorTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ErrorTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' The error type is shown as a name in a plain text box, not in a combo.
        ''' </summary>
        Public Property ErrorTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ErrorTypeNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property EventNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property EventNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ExecutionTimeTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Uses n0, which as a .NET numeric format adds the culture's group separators. For
        ''' example, 12345 shows as 12,345 under an English culture.
        ''' </summary>
        Public Property ExecutionTimeTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property FullUserNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FullUserNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property FullVersionNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FullVersionNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property IsErrorCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' A CheckBox rather than a text box, but New gives it the same Name, Height, group and
        ''' permission type as the text boxes.
        ''' </summary>
        Public Property IsErrorCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property ParameterTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ParameterTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        ''' <summary>
        ''' Builds the header labels, the Close button, and each data control with its caption
        ''' label. Every data control gets a Name, Height 23, SecurityGroup System and
        ''' DesignPermissionType HasReadAndWrite. Every caption label gets only the SecurityGroup. A
        ''' new field should follow the same steps so its permissions match the others.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            ' The title is the only header label given a fixed caption here, in 14 pt white text.
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With _
            {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0!, False, False),
                .ForeColor = Color.White,
                .Caption = "Error Log"
            }

            ' The subtitle gets a 12 pt yellow font but no caption in New.
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With _
            {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0!, False, False),
                .ForeColor = Color.Yellow
            }

            ' The Close button   
            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With _
            {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}


            'Error Date/Time
            ErrorDateTimeTextBox = New _
            RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of DateTime?) With _
            {.Name = "ErrorDateTimeTextBox", .Height = 23, .FormatString = "dd MMM yyyy HH:mm"}
            ' The FormatString above shows a two-digit day, abbreviated month name, four-digit
            ' year and 24-hour HH:mm time. The data controls and their labels share the System
            ' group, but only the data controls also get a design permission type.
            ErrorDateTimeTextBox.ControlPermissions.SecurityGroup = "System"
            ErrorDateTimeTextBox.ControlPermissions.DesignPermissionType = PermissionType.HasReadAndWrite

            ' Each label is created after its control and carries no Name, unlike the data
            ' controls.
            ErrorDateTimeTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With _
            {.Caption = "Error Date/Time:"}
            ErrorDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "System"

            'Error No
            ErrorNoTextBox = New _
            RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With _
            {.Name = "ErrorNoTextBox", .Height = 23, .FormatString = "d0"}
            ErrorNoTextBox.ControlPermissions.SecurityGroup = "System"
            ErrorNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.HasReadAndWrite

            ErrorNoTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With _
            {.Caption = "Error No:"}
            ErrorNoTextBox_Label.ControlPermissions.SecurityGroup = "System"

            'Error Text
            ErrorTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With _
            {.Name = "ErrorTextTextBox", .Height = 23, .IsMultiLine = True}
            ErrorTextTextBox.ControlPermissions.SecurityGroup = "System"
            ErrorTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.HasReadAndWrite

            ErrorTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With _
            {.Caption = "Error Text:"}
            ErrorTextTextBox_Label.ControlPermissions.SecurityGroup = "System"

            'Error Type
            ErrorTypeNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With _
            {.Name = "ErrorTypeNameTextBox", .Height = 23}
            ErrorTypeNameTextBox.ControlPermissions.SecurityGroup = "System"
            ErrorTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.HasReadAndWrite

            ErrorTypeNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With _
            {.Caption = "Error Type:"}
            ErrorTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

            'Event
            EventNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With _
            {.Name = "EventNameTextBox", .IsRequired = True, .Height = 23}
            EventNameTextBox.ControlPermissions.SecurityGroup = "System"
            EventNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.HasReadAndWrite

            ' The asterisk in this caption matches IsRequired on EventNameTextBox, which is the
            ' only control here marked required. Keep the two in step.
            EventNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With _
            {.Caption = "Event: *"}
            EventNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

            'Execution Time
            ExecutionTimeTextBox = New _
            RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With _
            {.Name = "ExecutionTimeTextBox", .Height = 23, .FormatString = "n0"}
            ExecutionTimeTextBox.ControlPermissions.SecurityGroup = "System"
            ExecutionTimeTextBox.ControlPermissions.DesignPermissionType = PermissionType.HasReadAndWrite

            ExecutionTimeTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With _
            {.Caption = "Execution Time:"}
            ExecutionTimeTextBox_Label.ControlPermissions.SecurityGroup = "System"

            'FullUserName
            FullUserNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With _
            {.Name = "FullUserNameTextBox", .Height = 23}
            FullUserNameTextBox.ControlPermissions.SecurityGroup = "System"
            FullUserNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.HasReadAndWrite

            FullUserNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With _
            {.Caption = "Username:"}
            FullUserNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

            'FullVersion
            FullVersionNoTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With _
            {.Name = "FullVersionNoTextBox", .Height = 23}
            FullVersionNoTextBox.ControlPermissions.SecurityGroup = "System"
            FullVersionNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.HasReadAndWrite

            FullVersionNoTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With _
            {.Caption = "Version:"}
            FullVersionNoTextBox_Label.ControlPermissions.SecurityGroup = "System"

            'IsError
            IsErrorCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox() With _
            {.Name = "IsErrorCheckBox", .Height = 23}
            IsErrorCheckBox.ControlPermissions.SecurityGroup = "System"
            IsErrorCheckBox.ControlPermissions.DesignPermissionType = PermissionType.HasReadAndWrite

            IsErrorCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With _
            {.Caption = "Error?:"}
            IsErrorCheckBox_Label.ControlPermissions.SecurityGroup = "System"

            'ParameterText
            ParameterTextTextBox = _
            New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With _
            {.Name = "ParameterTextTextBox", .Height = 23, .IsMultiLine = True}
            ' Built with IsMultiLine like ErrorTextTextBox. These two are the only multi-line
            ' boxes here.
            ParameterTextTextBox.ControlPermissions.SecurityGroup = "System"
            ParameterTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.HasReadAndWrite

            ParameterTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With _
            {.Caption = "Parameter Text:"}
            ParameterTextTextBox_Label.ControlPermissions.SecurityGroup = "System"

        End Sub
    End Class

End Namespace
