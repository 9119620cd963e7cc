Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace DBUser_Options.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        Property HeaderPanelTitleLabel As Labels.Label
        Property HeaderPanelSubTitleLabel As Labels.Label
        Property HeaderPanelUserInfoLabel As Labels.Label
        Property AppScreenID As Integer?
        Property MainSaveButton As Buttons.Button
        Property MainCancelButton As Buttons.Button

    End Interface

End Namespace
