Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces
Imports Ralnoro.WinForms.Controls.Labels
Imports Ralnoro.WinForms.Controls
Imports Ralnoro.WinForms.Helpers
Imports Ralnoro.WinForms.Controls.Buttons
Imports Ralnoro.WinForms.Controls.ComboBoxes

Namespace Login_TwoFactor.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Label and Button bind through imports spelled "Ralnoro". Visual Basic names are
        ''' case-insensitive, so these are the same RalnoRo.WinForms controls.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' Unlike the other login interfaces, this interface itself declares no AppScreenID, and
        ''' only the save and cancel buttons follow the header labels.
        ''' </summary>
        Property MainSaveButton As Button
        Property MainCancelButton As Button

    End Interface

End Namespace
