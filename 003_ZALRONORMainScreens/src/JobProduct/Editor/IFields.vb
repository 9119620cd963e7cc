Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.UI.Screens.Utility
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.License
Imports RalnoRo.WinForms.Utilities
Imports RalnoRo.WinForms.Controls.Base

Namespace JobProduct.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' The labels and buttons are written with full namespaces instead of Imports, so they
        ''' resolve to the same RalnoRo types the other screens use.
        ''' </summary>
        Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Nothing is allowed here. Unlike the kit item editor, this interface declares no Delete
        ''' button, only Save and Cancel.
        ''' </summary>
        Property AppScreenID As Integer?
        Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    End Interface

End Namespace
