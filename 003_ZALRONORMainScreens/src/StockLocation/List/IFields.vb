Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Layout.Splitters
Imports ZALRONOR.Common.DAL.Silos

Namespace StockLocation.List

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Declares the header labels, the filter panel's buttons and labels, and a validation
        ''' label that an implementing Fields class must supply as read-write properties. These come
        ''' on top of the members inherited from RalnoRo.WinForms.Interfaces.IFields. Every type
        ''' here is written fully qualified, so none of them relies on the Imports above.
        ''' </summary>
        Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The collapse and expand buttons form a pair, like the expanded and collapsed filter
        ''' labels above them.
        ''' </summary>
        Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label

    End Interface

End Namespace
