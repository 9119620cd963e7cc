Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.Reporting.Models
Imports RalnoRo.WinForms.Reporting

Namespace Job_CostSummary.List

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Labels.Label and Buttons.Button are partial names resolved through Imports
        ''' RalnoRo.WinForms.Controls. They are the same label and button types the other screens
        ''' use.
        ''' </summary>
        Property HeaderPanelTitleLabel As Labels.Label
        Property HeaderPanelSubTitleLabel As Labels.Label
        Property HeaderPanelUserInfoLabel As Labels.Label
        ''' <summary>
        ''' The filter panel members pair up as Clear and Filter, expanded and collapsed label, and
        ''' Collapse and Expand. Each property is assigned on its own.
        ''' </summary>
        Property FilterPanelClearButton As Buttons.Button
        Property FilterPanelFilterButton As Buttons.Button
        Property FilterPanelExpandedFilterLabel As Labels.Label
        Property FilterPanelCollapsedFilterLabel As Labels.Label
        Property FilterPanelCollapseButton As Buttons.Button
        Property FilterPanelExpandButton As Buttons.Button
        Property Filter_ValidationLabel As Labels.Label
        Property AppScreenID As Integer?
        ''' <summary>
        ''' Tabs.TabStrip resolves through Imports RalnoRo.WinForms.Layout. Unlike the Job_Cost
        ''' list, this interface declares the strip but no tab or grid properties.
        ''' </summary>
        Property Tabs As Tabs.TabStrip

    End Interface

End Namespace
