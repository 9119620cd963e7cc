Option Strict On
Option Explicit On
Option Infer On

Namespace DBUserPassword.Editor
	''' <summary>
	''' Builds the controls for the screen: the header labels, the Close and Save buttons, and four
	''' text boxes, each with its own label. DataBinder reads and writes these through _cfg.Fields.
	''' </summary>
	Public Class Fields : Implements IFields

		Private ReadOnly _cfg As Configuration
		Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
		Public Property AppScreenID As Integer? = 753 Implements IFields.AppScreenID
		Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainSaveButton
		Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainCancelButton
		''' <summary>
		''' Nothing until RefreshControls copies it from the spawn parameters on the first load.
		''' Main_Save replaces it with the value the save returns.
		''' </summary>
		Public Property DBUserID As Integer? = Nothing
		Public Property UserNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Property UserNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
		Public Property Confirm_New_PasswordTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Property Confirm_New_PasswordTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
		Public Property Enter_Current_PasswordTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Property Enter_Current_PasswordTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
		Public Property UserPasswordTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Property UserPasswordTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

		Public Sub New(configuration As Configuration)
			Me._cfg = configuration

			HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Change Password"}
			' The subtitle gets no caption here, only its font and colour.
			HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}

			' Both buttons are 29 high and are left out of the default tab order. Only Save is
			' marked IsDataAction, and only Save is given a security group.
			MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}
			MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
			MainSaveButton.ControlPermissions.SecurityGroup = "Universal Full Access"


			' Uses PermissionType.Protected, while the three password boxes use Edit.
			' RefreshControls fills it from the loaded row or, on a first load with no ID, from
			' the current user.
			UserNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "UserNameTextBox", .IsRequired = True, .Height = 23}
			UserNameTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
			UserNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Protected
			' The trailing "*" in each label caption matches IsRequired True on its text box.
			UserNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Username: *"}
			UserNameTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

			' The confirm and current-password boxes are masked and required. RefreshControls
			' clears them on the first load, but Main_Save sends only UserPasswordTextBox.Value.
			Confirm_New_PasswordTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "Confirm_New_PasswordTextBox", .IsRequired = True, .IsPassword = True, .Height = 23}
			Confirm_New_PasswordTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
			Confirm_New_PasswordTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
			Confirm_New_PasswordTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Confirm New Password: *"}
			Confirm_New_PasswordTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

			Enter_Current_PasswordTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "Enter_Current_PasswordTextBox", .IsRequired = True, .IsPassword = True, .Height = 23}
			Enter_Current_PasswordTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
			Enter_Current_PasswordTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
			Enter_Current_PasswordTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Enter Current Password: *"}
			Enter_Current_PasswordTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

			' MaxLength 50 is set on this box alone, and its value is the one passed to
			' DBUserPassword.Save.
			UserPasswordTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "UserPasswordTextBox", .IsRequired = True, .MaxLength = 50, .IsPassword = True, .Height = 23}
			UserPasswordTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
			UserPasswordTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
			UserPasswordTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Enter New Password: *"}
			UserPasswordTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

		End Sub

	End Class
End Namespace
