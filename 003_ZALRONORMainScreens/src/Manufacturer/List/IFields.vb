Imports ZALRONOR.Common.DAL.Models
Imports RalnoRo.WinForms.Interfaces
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms.Screens
Imports RalnoRo.WinForms.Controls

Namespace Manufacturer.List

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' These are written in full, so the label type does not depend on the file's imports,
        ''' which bring in RalnoRo.WinForms.Controls but not its Labels namespace.
        ''' </summary>
        Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property AppScreenID As Integer?
        ''' <summary>
        ''' Only the tab strip is exposed; no single tab or grid is part of this interface.
        ''' </summary>
        Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip

    End Interface

End Namespace
