Imports ZALRONOR.Common
Imports ZALRONOR.Common.Cache
Imports ZALRONOR.Common.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Forms
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Collections
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports System.Drawing

Namespace Login_Full.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' These are written with the full type name, so they stay the library's Label whichever of
        ''' the many imported namespaces, System.Drawing included, also define a Label.
        ''' </summary>
        Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The type is nullable, so an implementer may leave it Nothing. Login_TwoFactor's
        ''' interface is the one login interface here that does not declare this member.
        ''' </summary>
        Property AppScreenID As Integer?

    End Interface

End Namespace
