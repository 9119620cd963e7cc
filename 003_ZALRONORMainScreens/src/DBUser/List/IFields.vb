Imports ZALRONOR.Common
Imports RalnoRo
Imports RalnoRo.WinForms
Imports Telerik.WinControls.UI

Namespace DBUser.List

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' WinForms.Controls resolves through Imports RalnoRo, so these are the RalnoRo.WinForms
        ''' control types.
        ''' </summary>
        Property HeaderPanelTitleLabel As WinForms.Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As WinForms.Controls.Labels.Label
        Property HeaderPanelUserInfoLabel As WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The filter panel has Clear and Filter buttons, an expand and collapse button pair, and a
        ''' label for each of the two states.
        ''' </summary>
        Property FilterPanelClearButton As WinForms.Controls.Buttons.Button
        Property FilterPanelFilterButton As WinForms.Controls.Buttons.Button
        Property FilterPanelExpandedFilterLabel As WinForms.Controls.Labels.Label
        Property FilterPanelCollapsedFilterLabel As WinForms.Controls.Labels.Label
        Property FilterPanelCollapseButton As WinForms.Controls.Buttons.Button
        Property FilterPanelExpandButton As WinForms.Controls.Buttons.Button
        Property Filter_ValidationLabel As WinForms.Controls.Labels.Label
        ''' <summary>
        ''' There are no Save or Cancel buttons here, unlike the editor interfaces.
        ''' </summary>
        Property AppScreenID As Integer?

    End Interface

End Namespace
