Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Helpers
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition
Imports Silos = ZALRONOR.Common.DAL.Silos

Namespace Client.Details

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' The three header labels are declared under the same names in every screen interface in
        ''' this document, so code written against one screen's header follows the same shape for
        ''' the others.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' This is a nullable value rather than a control, so Nothing stays distinct from zero, and
        ''' callers must test HasValue before reading Value.
        ''' </summary>
        Property AppScreenID As Integer?
        ''' <summary>
        ''' The strip holds the tab members that follow, and the Main, Contact and ContactLog
        ''' prefixes on later buttons and filters match these tab names.
        ''' </summary>
        Property Tabs As TabStrip
        Property MainTab As Tab
        Property ContactTab As Tab
        Property ContactLogTab As Tab
        ''' <summary>
        ''' Save and cancel come in one pair for each editable tab, Main and Contact, while
        ''' ContactLog has only an add button and DeleteButton carries no tab prefix.
        ''' </summary>
        Property MainCancelButton As Buttons.Button
        Property MainSaveButton As Buttons.Button
        Property ContactCancelButton As Buttons.Button
        Property ContactSaveButton As Buttons.Button
        Property DeleteButton As Buttons.Button
        Property Main_EditAddressButton As Buttons.Button
        Property Contact_AddContactButton As Buttons.Button
        Property ContactLog_AddContactLog_ClientButton As Buttons.Button
        ''' <summary>
        ''' The ContactLog combo box is the only filter control on this screen, and its label is
        ''' declared right after it.
        ''' </summary>
        Property ContactLog_ContactIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Property ContactLog_ContactIDFilterComboBox_Label As Label
        ''' <summary>
        ''' Both IDs are nullable Integer values rather than controls; reading Value while either is
        ''' Nothing throws, so check HasValue first.
        ''' </summary>
        Property ClientID As Integer?
        Property MainAddressID As Integer?
        ''' <summary>
        ''' From here on, each editor control is paired with a matching _Label property declared
        ''' just before it.
        ''' </summary>
        Property AccountManagerUIDComboBox_Label As Label
        Property AccountManagerUIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Property AccountRefTextBox_Label As Label
        Property AccountRefTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Property ClientNameTextBox_Label As Label
        Property ClientNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Property ClientShortNameTextBox_Label As Label
        Property ClientShortNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Property ClientTypeIDComboBox_Label As Label
        Property ClientTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Property IsActiveCheckBox_Label As Label
        Property IsActiveCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Property KeyContactEmailTextBox_Label As Label
        Property KeyContactEmailTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Property KeyContactNameTextBox_Label As Label
        Property KeyContactNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Property KeyContactPhoneTextBox_Label As Label
        Property KeyContactPhoneTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Property MainFaxTextBox_Label As Label
        Property MainFaxTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Property MainPhoneTextBox_Label As Label
        Property MainPhoneTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Property NotesTextBox_Label As Label
        Property NotesTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Property VATNoTextBox_Label As Label
        Property VATNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Property Address1TextBox_Label As Label
        Property Address1TextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' Address2 and Address3 have no _Label property of their own, unlike every other editor
        ''' control in this run.
        ''' </summary>
        Property Address2TextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Property Address3TextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Property CountyTextBox_Label As Label
        Property CountyTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Property PostcodeTextBox_Label As Label
        Property PostcodeTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Property TownTextBox_Label As Label
        Property TownTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' The two grids are named after the Contact and ContactLog tabs declared above.
        ''' </summary>
        Property ContactGrid As Grid
        Property ContactLogGrid As Grid

    End Interface

End Namespace
