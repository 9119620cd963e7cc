' Builds, up front, every control an editor screen needs: header labels captioned "Depot",
' Save/Close/Edit Address/Map buttons, and a checkbox, text boxes and a combo box for the record,
' each with a paired caption label. The constructor sets each control's name, height, caption and
' limits. It then gives it a security group and, for inputs, a design permission type, so later
' permission handling can decide per control. The constructor must run before the properties are
' read, since none of the control properties has an initializer. AddressID, LocationID and
' PostcodeUrl hold record state and are not set here.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces

Namespace Location.Editor
	''' <summary>
	''' Of the members shown, only AppScreenID is mapped onto IFields; the controls are exposed as
	''' plain public properties that any caller can replace.
	''' </summary>
	Public Class Fields
		Implements IFields

		''' <summary>
		''' Assigned once from the constructor argument and read-only afterwards.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Property HeaderPanelTitleLabel As Labels.Label
		Public Property HeaderPanelSubTitleLabel As Labels.Label
		''' <summary>
		''' Left Nothing by the constructor, unlike the title and subtitle labels, so code using it
		''' must assign it or check for Nothing first.
		''' </summary>
		Public Property HeaderPanelUserInfoLabel As Labels.Label

		''' <summary>
		''' Defaults to 2271 but is nullable, so a caller can set it to Nothing.
		''' </summary>
		Public Property AppScreenID As Integer? = 2271 Implements IFields.AppScreenID

		Public Property MainSaveButton As Buttons.Button
		Public Property MainCancelButton As Buttons.Button
		Public Property Main_EditAddressButton As Buttons.Button
		Public Property Main_ExtPostcodeMapButton As Buttons.Button

		''' <summary>
		''' These three start as Nothing and nothing in this class assigns them; whoever loads a
		''' record must set them before they are read.
		''' </summary>
		Public Property AddressID As Integer? = Nothing
		Public Property LocationID As Integer? = Nothing
		Public Property PostcodeUrl As String = Nothing

		''' <summary>
		''' Each input control below has a matching _Label property holding its caption label, and
		''' both carry the same security group.
		''' </summary>
		Public Property IsActiveCheckBox_Label As Labels.Label
		Public Property IsActiveCheckBox As CheckBoxes.CheckBox
		Public Property LocationNameTextBox_Label As Labels.Label
		Public Property LocationNameTextBox As TextBoxes.NonMaskedTextBox
		Public Property NotesTextBox_Label As Labels.Label
		Public Property NotesTextBox As TextBoxes.NonMaskedTextBox
		Public Property PhoneNoTextBox_Label As Labels.Label
		Public Property PhoneNoTextBox As TextBoxes.NonMaskedTextBox
		Public Property Address1TextBox_Label As Labels.Label
		Public Property Address1TextBox As TextBoxes.NonMaskedTextBox
		Public Property Address2TextBox_Label As Labels.Label
		Public Property Address2TextBox As TextBoxes.NonMaskedTextBox
		Public Property Address3TextBox_Label As Labels.Label
		Public Property Address3TextBox As TextBoxes.NonMaskedTextBox
		Public Property CountyTextBox_Label As Labels.Label
		Public Property CountyTextBox As TextBoxes.NonMaskedTextBox
		Public Property DefaultStockLocationIDComboBox_Label As Labels.Label
		Public Property DefaultStockLocationIDComboBox As ComboBoxes.ComboBox
		Public Property PostcodeTextBox_Label As Labels.Label
		Public Property PostcodeTextBox As TextBoxes.NonMaskedTextBox
		Public Property TownTextBox_Label As Labels.Label
		Public Property TownTextBox As TextBoxes.NonMaskedTextBox

		Public Sub New(configuration As Configuration)
			_cfg = configuration

			' The title is drawn at 14 points and the subtitle at 12 points, both on coloured
			' text; the subtitle gets no caption here, so it is blank until set elsewhere.
			HeaderPanelTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Depot"}
			HeaderPanelSubTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}
			' The main buttons are 29 high, taller than the 23 used for every other control, and
			' are left out of the default tab order.
			Dim buttonClose As New Buttons.Button With {.Caption = "&Close"}
			buttonClose.Height = 29
			buttonClose.DefaultTabStop = False
			MainCancelButton = buttonClose
			' Save is flagged as a data action and restricted to the Admin security group; Close
			' gets no security group.
			Dim buttonSave As New Buttons.Button With {.IsDataAction = True, .Caption = "&Save"}
			buttonSave.Height = 29
			buttonSave.DefaultTabStop = False
			MainSaveButton = buttonSave
			MainSaveButton.ControlPermissions.SecurityGroup = "Admin"

			' Unlike every other control here, which uses Admin, this button belongs to the
			' Clients security group, and it is also flagged as a data action.
			Dim buttonAddressEdit As New Buttons.Button With {.Caption = "Edit &Address", .Name = "EditAddress"}
			buttonAddressEdit.Height = 23
			buttonAddressEdit.IsDataAction = True
			Main_EditAddressButton = buttonAddressEdit
			Main_EditAddressButton.ControlPermissions.SecurityGroup = "Clients"

			' The Map button is explicitly not a data action, so it is configured differently from
			' Save and Edit Address even though it shares Save's Admin group.
			Dim buttonMap As New Buttons.Button With {.Caption = "Ma&p", .Name = "ExtPostcodeMap"}
			buttonMap.Height = 23
			buttonMap.IsDataAction = False
			Main_ExtPostcodeMapButton = buttonMap
			Main_ExtPostcodeMapButton.ControlPermissions.SecurityGroup = "Admin"


			Dim checkboxIsActive As New CheckBoxes.CheckBox With {.Name = "IsActiveCheckBox"}
			checkboxIsActive.Height = 23
			IsActiveCheckBox = checkboxIsActive
			IsActiveCheckBox.ControlPermissions.SecurityGroup = "Admin"
			' Inputs get either PermissionType.Edit (the checkbox, name, notes, phone and
			' stock-location combo) or PermissionType.Visible (all address lines, county, postcode
			' and town), so the two groups can be granted different access.
			IsActiveCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
			IsActiveCheckBox_Label = New Labels.Label With {.Caption = "Active?:"}
			IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Admin"
			Dim textboxLocationName As New TextBoxes.NonMaskedTextBox With {.Name = "LocationNameTextBox"}
			' The name is the only input marked required and is capped at 50 characters; its label
			' caption ends in " *" to match.
			textboxLocationName.IsRequired = True
			textboxLocationName.MaxLength = 50
			textboxLocationName.Height = 23
			LocationNameTextBox = textboxLocationName
			LocationNameTextBox.ControlPermissions.SecurityGroup = "Admin"
			LocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
			LocationNameTextBox_Label = New Labels.Label With {.Caption = "Depot Name: *"}
			LocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
			' Notes is multi-line but keeps the same 23 height and gets no MaxLength, unlike name
			' and phone.
			Dim textboxNotes As New TextBoxes.NonMaskedTextBox With {.Name = "NotesTextBox", .IsMultiLine = True}
			textboxNotes.Height = 23
			NotesTextBox = textboxNotes
			NotesTextBox.ControlPermissions.SecurityGroup = "Admin"
			NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
			NotesTextBox_Label = New Labels.Label With {.Caption = "Notes:"}
			NotesTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
			' Phone number shares the 50-character cap with the name but is not required.
			Dim textboxPhoneNo As New TextBoxes.NonMaskedTextBox With {.Name = "PhoneNoTextBox", .MaxLength = 50}
			textboxPhoneNo.Height = 23
			PhoneNoTextBox = textboxPhoneNo
			PhoneNoTextBox.ControlPermissions.SecurityGroup = "Admin"
			PhoneNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
			PhoneNoTextBox_Label = New Labels.Label With {.Caption = "Phone No:"}
			PhoneNoTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

			' The address line is created with the Visible permission type rather than Edit.
			Dim textboxAddress1 As New TextBoxes.NonMaskedTextBox With {.Name = "Address1TextBox"}
			textboxAddress1.Height = 23
			Address1TextBox = textboxAddress1
			Address1TextBox.ControlPermissions.SecurityGroup = "Admin"
			Address1TextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
			Address1TextBox_Label = New Labels.Label With {.Caption = "Location Address:"}
			Address1TextBox_Label.ControlPermissions.SecurityGroup = "Admin"
			Dim textboxAddress2 As New TextBoxes.NonMaskedTextBox With {.Name = "Address2TextBox"}
			textboxAddress2.Height = 23
			Address2TextBox = textboxAddress2
			Address2TextBox.ControlPermissions.SecurityGroup = "Admin"
			Address2TextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
			Dim textboxAddress3 As New TextBoxes.NonMaskedTextBox With {.Name = "Address3TextBox"}
			textboxAddress3.Height = 23
			Address3TextBox = textboxAddress3
			Address3TextBox.ControlPermissions.SecurityGroup = "Admin"
			Address3TextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
			Dim textboxCounty As New TextBoxes.NonMaskedTextBox With {.Name = "CountyTextBox"}
			textboxCounty.Height = 23
			CountyTextBox = textboxCounty
			CountyTextBox.ControlPermissions.SecurityGroup = "Admin"
			CountyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
			CountyTextBox_Label = New Labels.Label With {.Caption = "County:"}
			CountyTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

			' Only the combo box itself is configured here; its items are not filled in by this
			' class.
			Dim comboboxDefaultStockLocation As New ComboBoxes.ComboBox With {.Name = "DefaultStockLocationIDComboBox"}
			comboboxDefaultStockLocation.Height = 23
			DefaultStockLocationIDComboBox = comboboxDefaultStockLocation
			DefaultStockLocationIDComboBox.ControlPermissions.SecurityGroup = "Admin"
			DefaultStockLocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
			DefaultStockLocationIDComboBox_Label = New Labels.Label With {.Caption = "Default Stock Location:"}
			DefaultStockLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Admin"

			' Postcode and town follow the address pattern: Visible permission type, Admin group,
			' no length limit.
			Dim textboxPostcode As New TextBoxes.NonMaskedTextBox With {.Name = "PostcodeTextBox"}
			textboxPostcode.Height = 23
			PostcodeTextBox = textboxPostcode
			PostcodeTextBox.ControlPermissions.SecurityGroup = "Admin"
			PostcodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
			PostcodeTextBox_Label = New Labels.Label With {.Caption = "Postcode:"}
			PostcodeTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
			Dim textboxTown As New TextBoxes.NonMaskedTextBox With {.Name = "TownTextBox"}
			textboxTown.Height = 23
			TownTextBox = textboxTown
			TownTextBox.ControlPermissions.SecurityGroup = "Admin"
			TownTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
			TownTextBox_Label = New Labels.Label With {.Caption = "Town:"}
			TownTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
		End Sub

	End Class
End Namespace
