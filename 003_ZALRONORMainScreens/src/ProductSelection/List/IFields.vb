Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports Telerik.WinControls.UI

Namespace ProductSelection.List

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Types are written as Labels.Label, Buttons.Button and so on, resolved through the
        ''' RalnoRo.WinForms.Controls import.
        ''' </summary>
        Property HeaderPanelTitleLabel As Labels.Label
        Property HeaderPanelSubTitleLabel As Labels.Label
        Property HeaderPanelUserInfoLabel As Labels.Label
        ''' <summary>
        ''' The filter panel members match those created in ProductionList.Details.Fields: Filter
        ''' and Clear buttons, one Filters label for the expanded panel and one for the collapsed
        ''' panel, and the collapse and expand buttons.
        ''' </summary>
        Property FilterPanelClearButton As Buttons.Button
        Property FilterPanelFilterButton As Buttons.Button
        Property FilterPanelExpandedFilterLabel As Labels.Label
        Property FilterPanelCollapsedFilterLabel As Labels.Label
        Property FilterPanelCollapseButton As Buttons.Button
        Property FilterPanelExpandButton As Buttons.Button
        ''' <summary>
        ''' In the ProductionList details screen, the matching label starts with an empty caption
        ''' and shows filter validation text.
        ''' </summary>
        Property Filter_ValidationLabel As Labels.Label
        Property AppScreenID As Integer?
        Property Tabs As TabStrip
        Property GridTab As Tab
        Property ReportTab As Tab
        ''' <summary>
        ''' The report lives on ReportTab and uses the Excel report type, unlike the PDF report in
        ''' the ProductionList details screen.
        ''' </summary>
        Property Report_TabReport As ZALRONOR.Common.Reports.ProductSelection.Excel.Report
        Property AddProductSelectionButton As Buttons.Button
        ''' <summary>
        ''' Each filter input is declared next to its label, which takes the _Label suffix.
        ''' </summary>
        Property DBSearchTextFilterTextBox As TextBoxes.NonMaskedTextBox
        Property DBSearchTextFilterTextBox_Label As Labels.Label
        Property IsActiveFilterCheckBox As CheckBoxes.CheckBox
        Property IsActiveFilterCheckBox_Label As Labels.Label
        ''' <summary>
        ''' A plain Boolean flag rather than a control, so it defaults to False.
        ''' </summary>
        Property IsProductSelectionFilter As Boolean
        ''' <summary>
        ''' Declared as the Grid type from RalnoRo.WinForms.Controls.Grids.
        ''' </summary>
        Property Grid As Grid

    End Interface

End Namespace
