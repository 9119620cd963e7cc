Imports ZALRONOR.Common
Imports SiloFields = ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_Analysis.Fields
Imports ZALRONOR.Common.Forms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace PurchaseOrderAnalysis.List

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' These are the same header labels as on every screen interface here, declared through the
        ''' imported short type name.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' The filter panel members match the purchase order list interface one for one, in the
        ''' same order.
        ''' </summary>
        Property FilterPanelClearButton As Button
        Property FilterPanelFilterButton As Button
        Property FilterPanelExpandedFilterLabel As Label
        Property FilterPanelCollapsedFilterLabel As Label
        Property FilterPanelCollapseButton As Button
        Property FilterPanelExpandButton As Button
        Property Filter_ValidationLabel As Label
        ''' <summary>
        ''' The type is nullable, so an implementing class may leave the screen ID as Nothing.
        ''' </summary>
        Property AppScreenID As Integer?
        Property Tabs As TabStrip
        ''' <summary>
        ''' GridTab, ReportTab and Grid go beyond the purchase order list interface and give shared
        ''' code direct access to both tabs and the grid. Grid is the same type the line selector
        ''' builds from its Grid_Columns structure.
        ''' </summary>
        Property GridTab As Tab
        Property ReportTab As Tab
        Property Grid As Grid

    End Interface

End Namespace
