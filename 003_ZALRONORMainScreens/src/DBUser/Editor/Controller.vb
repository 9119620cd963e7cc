' Connects the editor's buttons and input controls to handlers on BusinessLogic, so clicks and
' value changes are handled there. The constructor is the only wiring point. It needs
' config.Fields and config.BusinessLogic already built, which Configuration.Initialise ensures by
' creating Controller after both. No handler is removed, so a second Controller on the same Fields
' would make each handler run twice.
Namespace DBUser.Editor

Public Class Controller

    Public Sub New(ByVal config As Configuration)
        With config

            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            ' There is one change handler per editable control, matching the controls that
            ' ApplyInitialPermissions covers.
            AddHandler .Fields.DisplayNameTextBox.TextChanged, AddressOf .BusinessLogic.DisplayNameTextBox_TextChanged
            AddHandler .Fields.EmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.EmailAddressTextBox_TextChanged
            AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
            AddHandler .Fields.IsTestSystemUserCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsTestSystemUserCheckBox_ToggleStateChanged
            AddHandler .Fields.OfficePhoneTextBox.TextChanged, AddressOf .BusinessLogic.OfficePhoneTextBox_TextChanged
            AddHandler .Fields.TeamRoleIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamRoleIDComboBox_SelectedValueChanged
            AddHandler .Fields.UserInitialsTextBox.TextChanged, AddressOf .BusinessLogic.UserInitialsTextBox_TextChanged
            AddHandler .Fields.UserNameTextBox.TextChanged, AddressOf .BusinessLogic.UserNameTextBox_TextChanged
            AddHandler .Fields.UserRoleIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.UserRoleIDComboBox_SelectedValueChanged
            AddHandler .Fields.UserSignatureTextBox.TextChanged, AddressOf .BusinessLogic.UserSignatureTextBox_TextChanged

        End With
    End Sub

End Class

End Namespace
