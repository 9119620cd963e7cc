Imports System.ComponentModel
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace Contact.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' It is declared as Int32?, which is the same type as the Integer? used by the client
        ''' screens.
        ''' </summary>
        Property AppScreenID As Int32?
        Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Here delete sits with save and cancel under the Main prefix, whereas the client details
        ''' screen names its delete button without a prefix.
        ''' </summary>
        Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button

    End Interface

End Namespace
