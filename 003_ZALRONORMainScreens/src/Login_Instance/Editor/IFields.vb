Imports ZALRONOR.Common
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Utility
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Structs

Namespace Login_Instance.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' The short names Labels.Label, Buttons.Button and ComboBoxes.ComboBox resolve through the
        ''' RalnoRo.WinForms.Controls import.
        ''' </summary>
        Property HeaderPanelTitleLabel As Labels.Label
        Property HeaderPanelSubTitleLabel As Labels.Label
        Property HeaderPanelUserInfoLabel As Labels.Label
        Property AppScreenID As Integer?
        ''' <summary>
        ''' This is the same save and cancel pair that the two-factor interfaces declare.
        ''' </summary>
        Property MainSaveButton As Buttons.Button
        Property MainCancelButton As Buttons.Button
        ''' <summary>
        ''' This member is plain data rather than a control, and as a String property it is Nothing
        ''' until it is set.
        ''' </summary>
        Property DatabaseName As String
        ''' <summary>
        ''' The instance combo box has its own caption label, in the same label-and-control pairing
        ''' the Product.Details fields use.
        ''' </summary>
        Property AppInstanceComboBoxLabel As Labels.Label
        Property AppInstanceComboBox As ComboBoxes.ComboBox

    End Interface

End Namespace
