Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Entities
Imports ZALRONOR.Common.Screens.Generics.List
Imports ZALRONOR.Common.Controllers.Generics
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace Stock_Manage.List

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Declares the screen id, header labels, filter panel buttons and labels, the tab strip
        ''' with its grid and report tabs, and the grid itself that an implementing Fields class
        ''' must supply. These come on top of the base RalnoRo.WinForms.Interfaces.IFields members.
        ''' </summary>
        Property AppScreenID As Integer?
        ''' <summary>
        ''' Labels.Label and Buttons.Button resolve through the imported RalnoRo.WinForms.Controls
        ''' namespace, and Controls.Grids.Grid resolves through RalnoRo.WinForms.
        ''' </summary>
        Property HeaderPanelTitleLabel As Labels.Label
        Property HeaderPanelSubTitleLabel As Labels.Label
        Property HeaderPanelUserInfoLabel As Labels.Label
        Property FilterPanelClearButton As Buttons.Button
        Property FilterPanelFilterButton As Buttons.Button
        Property FilterPanelExpandedFilterLabel As Labels.Label
        Property FilterPanelCollapsedFilterLabel As Labels.Label
        ''' <summary>
        ''' This interface declares no collapse or expand buttons, so an implementer need not supply
        ''' them.
        ''' </summary>
        Property Filter_ValidationLabel As Labels.Label
        Property Tabs As TabStrip
        Property GridTab As Tab
        Property ReportTab As Tab
        Property Grid As Controls.Grids.Grid

    End Interface

End Namespace
