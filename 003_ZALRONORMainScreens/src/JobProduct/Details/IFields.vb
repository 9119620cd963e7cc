Imports ZALRONOR.Common.JobProduct
Imports ZALRONOR.Common.Reports

Namespace JobProduct.Details

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' These three header labels appear with the same names and the same RalnoRo label type on
        ''' every screen interface shown here. Code that only touches the header can work through
        ''' any of them alike.
        ''' </summary>
        Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The filter panel members come in pairs: Clear with Filter, expanded with collapsed
        ''' label, and Collapse with Expand. Each is a read-write property, so replacing one leaves
        ''' its partner unchanged.
        ''' </summary>
        Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Int32? is the same type as the Integer? the other interfaces use. Nothing is allowed, so
        ''' a reader must handle a missing screen ID.
        ''' </summary>
        Property AppScreenID As Int32?
        Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
        Property MainTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Property JobProduct_TotalTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Property StockAllocationTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Property BOMCostingReportTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Property BOMSignOutSheetTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Property BOMCostingTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Property BOMSignOutTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' This is the only grid the interface declares. The Fields class also keeps a second
        ''' shared column set, JobProduct_TotalGrid_Columns, besides Grid_Columns, but no grid for
        ''' it is reachable through IFields.
        ''' </summary>
        Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

    End Interface

End Namespace
