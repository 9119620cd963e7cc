Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace Stocktake.List

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' This has the same header and filter panel members as the Stocktake Details interface but
        ''' no AppScreenID. The grid, tab and stocktake filter members come after them.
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
        Property Tabs As TabStrip
        ''' <summary>
        ''' GridTab is exposed on its own as well as through the Tabs strip.
        ''' </summary>
        Property GridTab As Tab
        Property AddStockTakeButton As Button
        ''' <summary>
        ''' The date range filter pairs each From and To picker with its own _Label property, as the
        ''' checkbox filter below does.
        ''' </summary>
        Property DateFromFilterDatePicker As DatePicker
        Property DateFromFilterDatePicker_Label As Label
        Property DateToFilterDatePicker As DatePicker
        Property DateToFilterDatePicker_Label As Label
        Property IsUnconfirmedFilterCheckBox As CheckBox
        Property IsUnconfirmedFilterCheckBox_Label As Label
        ''' <summary>
        ''' LocationIDFilter is a nullable Integer, not a control, so it has no label and may be
        ''' Nothing.
        ''' </summary>
        Property LocationIDFilter As Integer?
        Property Grid As Grid

    End Interface

End Namespace
