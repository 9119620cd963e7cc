Imports StockFields = ZALRONOR.Common.DAL.Silos.Movement_CurrentTotalStock.Fields
Imports ZALRONOR.Common.Reports.StockTotal.Excel
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace Stock_Total.List

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Declares the controls and values that an implementing Fields class must supply for the
        ''' stock total list screen, on top of the base RalnoRo.WinForms.Interfaces.IFields members.
        ''' It covers the header and filter panel controls, the tab strip with its grid and report
        ''' tabs, the report object, each filter input paired with its own label, a location filter
        ''' value and the grid.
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
        Property Filter_ValidationLabel As Label
        Property AppScreenID As Integer?
        Property Tabs As TabStrip
        Property GridTab As Tab
        Property ReportTab As Tab
        ''' <summary>
        ''' Report is resolved through the imported ZALRONOR.Common.Reports.StockTotal.Excel
        ''' namespace, and being a reference type it may be Nothing.
        ''' </summary>
        Property Report_TabReport As Report
        ''' <summary>
        ''' Each filter input is declared next to a matching _Label property, so an implementer
        ''' supplies both halves of every filter row.
        ''' </summary>
        Property ProductTypeIDFilterComboBox As ComboBox
        Property ProductTypeIDFilterComboBox_Label As Label
        Property ProductIDFilterComboBox As ComboBox
        Property ProductIDFilterComboBox_Label As Label
        Property DBSearchTextFilterTextBox As NonMaskedTextBox
        Property DBSearchTextFilterTextBox_Label As Label
        ''' <summary>
        ''' The unallocated-stock filter is a check box, so it holds a yes or no choice rather than
        ''' a list value.
        ''' </summary>
        Property HasUnAllocatedStockFilterCheckBox As CheckBox
        Property HasUnAllocatedStockFilterCheckBox_Label As Label
        ''' <summary>
        ''' LocationIDFilter is a bare Integer? with no control or label, so it holds a location id
        ''' or Nothing instead of a user input.
        ''' </summary>
        Property LocationIDFilter As Integer?
        Property Grid As Grid

    End Interface

End Namespace
