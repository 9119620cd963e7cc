Imports ZALRONOR.Common
Imports System.Drawing
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.UserControls

Namespace Address.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' View places the title and subtitle labels in the header. The user-info label is declared
        ''' here, but View does not place it.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' Nullable, so an implementation may leave it as Nothing.
        ''' </summary>
        Property AppScreenID As Integer?
        ''' <summary>
        ''' Each address line comes as a label and text box pair. View's AddRow puts each pair on
        ''' one row, with the label first.
        ''' </summary>
        Property Address1TextBox_Label As Label
        Property Address1TextBox As NonMaskedTextBox
        Property Address2TextBox_Label As Label
        Property Address2TextBox As NonMaskedTextBox
        Property Address3TextBox_Label As Label
        Property Address3TextBox As NonMaskedTextBox
        ''' <summary>
        ''' Country is declared before County here, but View shows it last, after Postcode.
        ''' </summary>
        Property CountryTextBox_Label As Label
        Property CountryTextBox As NonMaskedTextBox
        Property CountyTextBox_Label As Label
        Property CountyTextBox As NonMaskedTextBox
        Property PostcodeTextBox_Label As Label
        Property PostcodeTextBox As NonMaskedTextBox
        Property TownTextBox_Label As Label
        Property TownTextBox As NonMaskedTextBox
        ''' <summary>
        ''' View gives each of these four buttons a fixed 100 px cell.
        ''' </summary>
        Property MainDeleteButton As Button
        ''' <summary>
        ''' View adds this button to the postcode row, to the right of the postcode text box.
        ''' </summary>
        Property Main_ExtPostcodeMapButton As Button
        Property MainCancelButton As Button
        Property MainSaveButton As Button

    End Interface

End Namespace
