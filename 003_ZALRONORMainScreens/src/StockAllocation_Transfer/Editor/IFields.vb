Imports RalnoRo

Namespace StockAllocation_Transfer.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        Property HeaderPanelTitleLabel As WinForms.Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As WinForms.Controls.Labels.Label
        Property HeaderPanelUserInfoLabel As WinForms.Controls.Labels.Label
        Property AppScreenID As Integer?
        Property MainSaveButton As WinForms.Controls.Buttons.Button
        Property MainCancelButton As WinForms.Controls.Buttons.Button

    End Interface

End Namespace
