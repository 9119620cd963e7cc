Imports ZALRONOR.Common.BLL.BDO
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Reports.StockWorks
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Boxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Fields
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.MenuItems
Imports RalnoRo.WinForms.Controls.Panels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Body
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace ReturnToStockList.Details

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Exposes the return-to-stock details screen's header labels and filter panel controls to
        ''' shared screen code. The filter panel has clear and filter buttons, paired expanded and
        ''' collapsed labels, collapse and expand buttons, and a validation label. Label and Button
        ''' are bare names that resolve through the file's imports. The interface declares no screen
        ''' ID, tabs or grid, although those namespaces are imported.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        Property FilterPanelClearButton As Button
        Property FilterPanelFilterButton As Button
        Property FilterPanelExpandedFilterLabel As Label
        Property FilterPanelCollapsedFilterLabel As Label
        Property FilterPanelCollapseButton As Button
        Property FilterPanelExpandButton As Button
        ''' <summary>
        ''' The validation label belongs to the filter panel and sits beside the filter buttons
        ''' rather than with the header labels.
        ''' </summary>
        Property Filter_ValidationLabel As Label

    End Interface

End Namespace
