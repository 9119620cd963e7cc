Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers

Namespace EventLog.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        Property HeaderPanelTitleLabel As Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As Controls.Labels.Label
        Property HeaderPanelUserInfoLabel As Controls.Labels.Label
        Property MainCancelButton As Controls.Buttons.Button

    End Interface

End Namespace
