Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Labels

Namespace Location.List

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Each screen interface shown here except Location.Editor's declares these three header
        ''' labels, and Product.Details.Fields shows an implementer creating them in its
        ''' constructor.
        ''' </summary>
        Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The type is a nullable Integer, so Nothing is a legal value until an implementer assigns
        ''' an id.
        ''' </summary>
        Property AppScreenID As Integer?
        ''' <summary>
        ''' Nothing in the interface requires GridTab to be one of the tabs in Tabs, or Grid to sit
        ''' on GridTab.
        ''' </summary>
        Property Tabs As TabStrip
        Property GridTab As Tab
        Property Grid As Grid

    End Interface

End Namespace
