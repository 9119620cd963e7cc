Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace DBUser.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        Property AppScreenID As Integer?
        Property MainSaveButton As Button
        Property MainCancelButton As Button
        Property MainDeleteButton As Button
        ''' <summary>
        ''' Matches SpawnParameters.DBUserID in SCREENDATA. Setting that one to a value also sets
        ''' HasSpawnCallValue.
        ''' </summary>
        Property DBUserID As Integer?
        ''' <summary>
        ''' These flags are Boolean?, so they can hold Nothing as well as True or False.
        ''' </summary>
        Property HasTwoFactor As Boolean?
        Property IsWebUser As Boolean?
        ''' <summary>
        ''' The Prev values are plain data, not controls.
        ''' </summary>
        Property PrevDBUserID As Integer?
        Property PrevEmailAddress As String
        ''' <summary>
        ''' From here on, each input control is preceded by its own caption label property.
        ''' </summary>
        Property DisplayNameTextBox_Label As Label
        Property DisplayNameTextBox As NonMaskedTextBox
        Property EmailAddressTextBox_Label As Label
        Property EmailAddressTextBox As NonMaskedTextBox
        Property IsActiveCheckBox_Label As Label
        Property IsActiveCheckBox As CheckBox
        Property IsTestSystemUserCheckBox_Label As Label
        Property IsTestSystemUserCheckBox As CheckBox
        Property OfficePhoneTextBox_Label As Label
        Property OfficePhoneTextBox As NonMaskedTextBox
        Property TeamRoleIDComboBox_Label As Label
        ''' <summary>
        ''' SCREENDATA keeps TeamRoleIDComboBox_CACHEITEM for this combo. IsValid fails when that
        ''' item exists but its TeamRole cache is gone or expired, and it passes when the item is
        ''' Nothing.
        ''' </summary>
        Property TeamRoleIDComboBox As ComboBox
        Property UserInitialsTextBox_Label As Label
        Property UserInitialsTextBox As NonMaskedTextBox
        Property UserNameTextBox_Label As Label
        Property UserNameTextBox As NonMaskedTextBox
        Property UserRoleIDComboBox_Label As Label
        ''' <summary>
        ''' Its cache item in SCREENDATA is checked the same way against the DBUserRole cache.
        ''' </summary>
        Property UserRoleIDComboBox As ComboBox
        Property UserSignatureTextBox_Label As Label
        Property UserSignatureTextBox As NonMaskedTextBox

    End Interface

End Namespace
