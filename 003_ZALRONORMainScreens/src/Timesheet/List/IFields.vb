Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Reports.Timesheet.Excel
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Tabs

Namespace Timesheet.List

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Every control type in this interface is written with its full namespace except TabStrip,
        ''' Tab and Report, which resolve through the Imports above.
        ''' </summary>
        Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The filter panel comes in pairs: collapse and expand buttons, and an expanded and a
        ''' collapsed filter label, so an implementation must return both halves of each pair.
        ''' </summary>
        Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' A separate label for filter validation messages, apart from the expanded and collapsed
        ''' filter labels.
        ''' </summary>
        Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Nullable, so the screen's ID may be unset and readers must handle Nothing.
        ''' </summary>
        Property AppScreenID As Integer?
        Property Tabs As TabStrip
        Property GridTab As Tab
        ''' <summary>
        ''' Two tabs are exposed, one for the grid and one for the report, both belonging to the
        ''' Tabs strip above.
        ''' </summary>
        Property ReportTab As Tab
        Property GridSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property GridCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property Report_TabReport As Report

    End Interface

End Namespace
