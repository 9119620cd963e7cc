Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Controls.Buttons
Imports ZALRONOR.Common.DAL
Imports RalnoRo.WinForms.Layout.Tabs

Namespace ClientType.List

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Only the header labels, the screen ID and the tab strip are declared; this interface has
        ''' no tab, button or grid member.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' It is a nullable Integer, so Nothing stays distinct from zero.
        ''' </summary>
        Property AppScreenID As Integer?
        Property Tabs As TabStrip

    End Interface

End Namespace
