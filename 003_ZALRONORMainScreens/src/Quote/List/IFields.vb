Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.Reports.Quote.Excel
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace Quote.List

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Lists the header labels and the filter panel controls that shared code drives on the
        ''' quote list screen. The filter panel has clear and filter buttons, a validation label,
        ''' and paired expanded/collapsed labels with collapse/expand buttons. Unlike some sibling
        ''' list interfaces, it declares no screen ID, tabs or grid.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        Property FilterPanelClearButton As Button
        Property FilterPanelFilterButton As Button
        ''' <summary>
        ''' The expanded and collapsed labels come as a pair, one for each state of the filter
        ''' panel.
        ''' </summary>
        Property FilterPanelExpandedFilterLabel As Label
        Property FilterPanelCollapsedFilterLabel As Label
        ''' <summary>
        ''' Collapse and expand are separate buttons rather than one toggle.
        ''' </summary>
        Property FilterPanelCollapseButton As Button
        Property FilterPanelExpandButton As Button
        Property Filter_ValidationLabel As Label

    End Interface

End Namespace
