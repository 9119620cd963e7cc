Option Explicit On
Option Infer Off
Option Strict On

Imports ZALRONOR.Common.DAL.Caches
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.Primitives
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Docking

Namespace Job.List

'''-------------------------------------------------------------------------------------------------
''' <summary>
'''   Fields Class.
''' </summary>
'''
'''===================================================================================================

Partial Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Code"
    ''' <summary>
    ''' Read-only, so only a constructor of this class can assign it; it holds the configuration the
    ''' screen is built with.
    ''' </summary>
    Private ReadOnly _cfg As RalnoRo.WinForms.Base.Configuration

#End Region

#Region "Filter"

    ''' <summary>
    ''' The filter panel has separate expand and collapse buttons and a separate caption label for
    ''' each state, so whichever pair is shown depends on whether the panel is open.
    ''' </summary>
    Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' The header panel's title, subtitle and user-info labels are declared with the filter panel
    ''' members but are separate properties.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As Label
    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelUserInfoLabel As Label


    ''' <summary>
    ''' Label for the filter's validation message, held apart from the individual filter controls.
    ''' </summary>
    Public Property Filter_ValidationLabel As Label

#End Region

#Region "Layout"

    ''' <summary>
    ''' A nullable Integer that starts at 859, so it has a value unless code sets it to Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 859

    ''' <summary>
    ''' The strip holds the grid and report tabs; Report_TabReport is typed as the Excel job report
    ''' from the common reports namespace.
    ''' </summary>
    Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip

    Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Public Property ReportTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Public Property Report_TabReport As ZALRONOR.Common.Reports.Job.Excel.Report


#End Region

#Region "Controls"

    ''' <summary>
    ''' The one action button in this region; every other control here belongs to the filter set.
    ''' </summary>
    Public Property AddJobButton As RalnoRo.WinForms.Controls.Buttons.Button


    ''' <summary>
    ''' Each filter control has a matching _Label property that holds its caption label.
    ''' </summary>
    Public Property ClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ClientIDFilterComboBox_Label As Label
    Public Property ClientContactIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ClientContactIDFilterComboBox_Label As Label

    ''' <summary>
    ''' A masked numeric box typed to Integer; the production year and quote number filters use the
    ''' same type.
    ''' </summary>
    Public Property JobNoFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property JobNoFilterTextBox_Label As Label
    Public Property JobByUIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property JobByUIDFilterComboBox_Label As Label
    Public Property JobStatusIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property JobStatusIDFilterComboBox_Label As Label

    Public Property QuoteIDFilterSelector As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' Keeps the quote ID as a nullable Integer apart from the selector's text box and button, so
    ''' it stays Nothing until code assigns it.
    ''' </summary>
    Public Property QuoteID As Integer?
    Public Property QuoteIDFilterSelector_Button As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property QuoteIDFilterSelector_Label As Label

    ''' <summary>
    ''' The chassis number and PO reference filters are plain non-masked text boxes, unlike the
    ''' numeric job and year boxes.
    ''' </summary>
    Public Property ChassisNoFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ChassisNoFilterTextBox_Label As Label
    Public Property PORefFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property PORefFilterTextBox_Label As Label
    Public Property ProductionYearFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property ProductionYearFilterTextBox_Label As Label

    Public Property CabTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property CabTypeIDFilterComboBox_Label As Label
    Public Property BuildTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property BuildTypeIDFilterComboBox_Label As Label
    Public Property EndClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property EndClientIDFilterComboBox_Label As Label

    ''' <summary>
    ''' The start and completion dates each use a From/To pair of date pickers, so each date is
    ''' filtered as a range.
    ''' </summary>
    Public Property StartDateFromFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property StartDateFromFilterDatePicker_Label As Label
    Public Property StartDateToFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property StartDateToFilterDatePicker_Label As Label
    Public Property CompletionDateFromFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property CompletionDateFromFilterDatePicker_Label As Label
    Public Property CompletionDateToFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property CompletionDateToFilterDatePicker_Label As Label
    Public Property QuoteNoFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property QuoteNoFilterTextBox_Label As Label

#End Region

#Region "Grid"

    ''' <summary>
    ''' The property and its type are both named Grid; the type comes from the imported
    ''' RalnoRo.WinForms.Controls.Grids namespace.
    ''' </summary>
    Public Property Grid As Grid

#End Region

End Class

End Namespace
