Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace EventLog.List

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' These are the header labels; the list view puts the title and a 300-wide user info label
        ''' on one row.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' In the list view Collapse sits in the expanded filter column and Expand in the collapsed
        ''' one, which starts at width 0.
        ''' </summary>
        Property FilterPanelClearButton As Button
        Property FilterPanelFilterButton As Button
        Property FilterPanelExpandedFilterLabel As Label
        Property FilterPanelCollapsedFilterLabel As Label
        Property FilterPanelCollapseButton As Button
        Property FilterPanelExpandButton As Button
        ''' <summary>
        ''' The list view gives this label its own 22 row under the filters, so messages do not move
        ''' the Clear and Filter buttons.
        ''' </summary>
        Property Filter_ValidationLabel As Label

    End Interface

End Namespace
