Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces

Namespace Stock_Movement.List

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Declares the header labels, the filter panel's buttons and labels, a validation label, a
        ''' screen id and the tab strip that an implementing Fields class must supply for this list
        ''' screen. These are added to the base RalnoRo.WinForms.Interfaces.IFields members.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        Property FilterPanelClearButton As Button
        Property FilterPanelFilterButton As Button
        Property FilterPanelExpandedFilterLabel As Label
        Property FilterPanelCollapsedFilterLabel As Label
        ''' <summary>
        ''' The collapse and expand buttons come as a pair, alongside the expanded and collapsed
        ''' filter labels.
        ''' </summary>
        Property FilterPanelCollapseButton As Button
        Property FilterPanelExpandButton As Button
        Property Filter_ValidationLabel As Label
        ''' <summary>
        ''' Integer? allows the screen id to be Nothing.
        ''' </summary>
        Property AppScreenID As Integer?
        Property Tabs As TabStrip

    End Interface

End Namespace
