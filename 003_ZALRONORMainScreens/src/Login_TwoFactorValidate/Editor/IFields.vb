Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.CheckBoxes

Namespace Login_TwoFactorValidate.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' The unqualified Label and Button resolve through the RalnoRo.WinForms.Controls.Labels
        ''' and .Buttons imports.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' This interface declares the screen id even though the plain Login_TwoFactor interface
        ''' leaves it out. It is nullable, so Nothing is allowed.
        ''' </summary>
        Property AppScreenID As Integer?
        ''' <summary>
        ''' The save and cancel buttons follow the header labels, in the same order as on
        ''' Login_TwoFactor.
        ''' </summary>
        Property MainSaveButton As Button
        Property MainCancelButton As Button

    End Interface

End Namespace
