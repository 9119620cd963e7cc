Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports ZALRONOR.Common.DAL.Framework
Imports RalnoRo.WinForms.Helpers

Namespace Job_Copy.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' The header labels and the nullable screen ID follow the same pattern as the other screen
        ''' interfaces.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        Property AppScreenID As Integer?
        Property MainSaveButton As Button
        Property MainCancelButton As Button
        ''' <summary>
        ''' Each of the three combo boxes has a separate _Label property. Assigning a new combo does
        ''' not replace its label, so the two must be set together to stay matched.
        ''' </summary>
        Property ClientIDComboBox_Label As Label
        Property ClientIDComboBox As ComboBox
        Property JobByUIDComboBox_Label As Label
        Property JobByUIDComboBox As ComboBox
        Property ClientContactIDComboBox_Label As Label
        Property ClientContactIDComboBox As ComboBox

    End Interface

End Namespace
