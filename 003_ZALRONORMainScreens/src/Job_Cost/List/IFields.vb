Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI
Imports ZALRONOR.Common.DAL.Silos.Job_Cost
Imports ZALRONOR.Common.Reports.Job_Cost.PDF
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers

Namespace Job_Cost.List

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Label, Button, Grid and Tab resolve through the Imports at the top to the same RalnoRo
        ''' controls the other screens name in full.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' The filter panel has paired members: Clear and Filter buttons, expanded and collapsed
        ''' labels, and Collapse and Expand buttons. Each is set on its own.
        ''' </summary>
        Property FilterPanelClearButton As Button
        Property FilterPanelFilterButton As Button
        Property FilterPanelExpandedFilterLabel As Label
        Property FilterPanelCollapsedFilterLabel As Label
        Property FilterPanelCollapseButton As Button
        Property FilterPanelExpandButton As Button
        Property Filter_ValidationLabel As Label
        Property AppScreenID As Integer?
        ''' <summary>
        ''' GridTab and ReportTab are the two tabs declared alongside the strip.
        ''' </summary>
        Property Tabs As TabStrip
        Property GridTab As Tab
        Property ReportTab As Tab
        ''' <summary>
        ''' Here each filter combo comes before its label, the reverse of the Job_Copy editor.
        ''' Declaration order in an interface has no effect on implementers.
        ''' </summary>
        Property ClientIDFilterComboBox As ComboBox
        Property ClientIDFilterComboBox_Label As Label
        Property JobIDFilterComboBox As ComboBox
        Property JobIDFilterComboBox_Label As Label
        Property CostTypeIDFilterComboBox As ComboBox
        Property CostTypeIDFilterComboBox_Label As Label
        ''' <summary>
        ''' The single grid for this list. It is declared after the filters but does not depend on
        ''' them.
        ''' </summary>
        Property Grid As Grid

    End Interface

End Namespace
