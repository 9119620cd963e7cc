Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Grids.DAL
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Enumerations
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI

Namespace Action.List

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Title, subtitle and user-info labels for the header panel. These are typed as
        ''' Labels.Label through the imported Controls namespace, while the other screens'
        ''' interfaces use the bare Label name.
        ''' </summary>
        Property HeaderPanelTitleLabel As Labels.Label
        Property HeaderPanelSubTitleLabel As Labels.Label
        Property HeaderPanelUserInfoLabel As Labels.Label
        ''' <summary>
        ''' The filter panel exposes a clear button and a filter button, plus two label and button
        ''' sets, one for the expanded state and one for the collapsed state.
        ''' </summary>
        Property FilterPanelClearButton As Buttons.Button
        Property FilterPanelFilterButton As Buttons.Button
        Property FilterPanelExpandedFilterLabel As Labels.Label
        Property FilterPanelCollapsedFilterLabel As Labels.Label
        Property FilterPanelCollapseButton As Buttons.Button
        Property FilterPanelExpandButton As Buttons.Button
        ''' <summary>
        ''' The filter's validation label is separate from the expanded and collapsed filter labels.
        ''' </summary>
        Property Filter_ValidationLabel As Labels.Label
        ''' <summary>
        ''' Unlike the other list interfaces here, this one exposes a Grid as well as the tab strip.
        ''' </summary>
        Property Tabs As TabStrip
        Property Grid As Grid

    End Interface

End Namespace
