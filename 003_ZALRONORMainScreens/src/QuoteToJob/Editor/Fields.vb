' Builds the editor's controls and holds the screen's state values in one object that DataBinder
' reads and writes through the Configuration. The constructor creates the header labels, the Save
' and Close buttons, the user combo box, the start date picker and their labels, and ties the Save
' button, the editable controls and their labels to the "Quotes" security group. QuoteID, JobID
' and QuoteFullName start as Nothing and are filled in by DataBinder.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports System.Drawing

Namespace QuoteToJob.Editor
Public Class Fields
	Implements IFields

#Region "Fields"

	Private ReadOnly _cfg As Configuration
	Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
	Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
	Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
	Public Property AppScreenID As Integer? = 868 Implements IFields.AppScreenID
	Public Property MainSaveButton As Button Implements IFields.MainSaveButton
	Public Property MainCancelButton As Button Implements IFields.MainCancelButton
	Public Property QuoteFullName As String = Nothing
	Public Property QuoteID As Integer? = Nothing
	Public Property JobID As Integer? = Nothing
	Public Property JobByUIDComboBox_Label As Label
	Public Property JobByUIDComboBox As ComboBox
	Public Property StartDateDatePicker_Label As Label
	Public Property StartDateDatePicker As DatePicker

#End Region

#Region "Constructors"

	Sub New(ByVal configuration As Configuration)

		_cfg = configuration

		' The title caption is fixed here, while the sub-title label is given no caption.
		HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Accept Quote and Add Job(s)"}

		HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

		MainCancelButton = New Button() With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}
		' Only Save is marked as a data action and given the "Quotes" security group; Close has no
		' permission settings.
		MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
		MainSaveButton.ControlPermissions.SecurityGroup = "Quotes"

		JobByUIDComboBox = New ComboBox() With {.Name = "JobByUIDComboBox", .IsRequired = True, .Height = 23}
		JobByUIDComboBox.ControlPermissions.SecurityGroup = "Quotes"
		' The EnabledOnly design permission is applied to the combo box and the date picker, the
		' two editable inputs.
		JobByUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.EnabledOnly
		' The asterisk in the caption matches IsRequired on the combo box.
		JobByUIDComboBox_Label = New Label() With {.Caption = "Job By: *"}
		JobByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Quotes"
		' Main_PreSave checks a changed start date against these MinValue and MaxValue bounds, and
		' this format matches the dd/MM/yyyy used in its error messages.
		StartDateDatePicker = New DatePicker() With {.Name = "StartDateDatePicker", .MinValue = "01/01/2000", .MaxValue = "01/01/2050", .FormatString = "dd/MM/yyyy", .Height = 23}
		StartDateDatePicker.ControlPermissions.SecurityGroup = "Quotes"
		StartDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.EnabledOnly
		StartDateDatePicker_Label = New Label() With {.Caption = "Start Date:"}
		StartDateDatePicker_Label.ControlPermissions.SecurityGroup = "Quotes"
	End Sub

#End Region

End Class
End Namespace
