Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.Reports.JobCard.Custom
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace Job.Details

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Header labels, handed over as controls rather than text.
        ''' </summary>
        Property HeaderPanelTitleLabel As Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As Controls.Labels.Label
        Property HeaderPanelUserInfoLabel As Controls.Labels.Label
        ''' <summary>
        ''' Nullable like the other IDs here, so it can be Nothing.
        ''' </summary>
        Property AppScreenID As Integer?
        ''' <summary>
        ''' Besides the strip, four tabs are also exposed on their own, so code can reach a tab
        ''' directly instead of searching the strip.
        ''' </summary>
        Property Tabs As Layout.Tabs.TabStrip
        Property MainTab As Layout.Tabs.Tab
        Property JobItemTab As Layout.Tabs.Tab
        Property JobOptionTab As Layout.Tabs.Tab
        Property JobCardTab As Layout.Tabs.Tab
        ''' <summary>
        ''' Save and Cancel come in three pairs, for the main, job item and job option tabs; the job
        ''' card tab has a report instead of a pair.
        ''' </summary>
        Property MainSaveButton As Buttons.Button
        Property MainCancelButton As Buttons.Button
        Property JobItemSaveButton As Buttons.Button
        Property JobItemCancelButton As Buttons.Button
        Property JobOptionSaveButton As Buttons.Button
        Property JobOptionCancelButton As Buttons.Button
        ''' <summary>
        ''' Typed as the custom job card Report from the common reports namespace.
        ''' </summary>
        Property JobCard_TabReport As Common.Reports.JobCard.Custom.Report
        ''' <summary>
        ''' Buttons for single actions, outside the three Save/Cancel pairs.
        ''' </summary>
        Property MarkAsCompleteButton As Buttons.Button
        Property CancelJobButton As Buttons.Button
        Property DeleteButton As Buttons.Button
        Property EditJob_CopyButton As Buttons.Button
        Property Main_EditQuoteButton As Buttons.Button
        Property Main_FileLocationSelectorButton As Buttons.Button
        Property Main_ExtViewFileFolderButton As Buttons.Button
        Property Main_ViewJobProductButton As Buttons.Button
        ''' <summary>
        ''' Each flag is a Boolean?, so it can be Nothing as well as True or False; IsComplete and
        ''' IsNotComplete are separate properties and nothing in the interface ties one to the
        ''' other.
        ''' </summary>
        Property IsCancelled As Boolean?
        Property IsComplete As Boolean?
        Property IsNotComplete As Boolean?
        Property JobFullName As String
        ''' <summary>
        ''' JobID and QuoteID are both nullable, so either can be Nothing.
        ''' </summary>
        Property JobID As Integer?
        Property QuoteID As Integer?
        ''' <summary>
        ''' From here each field is a pair: a caption label with the _Label suffix, then its input
        ''' control, the two a view places side by side.
        ''' </summary>
        Property AddedByUserDisplayNameTextBox_Label As Controls.Labels.Label
        ''' <summary>
        ''' Free text fields use NonMaskedTextBox.
        ''' </summary>
        Property AddedByUserDisplayNameTextBox As TextBoxes.NonMaskedTextBox
        Property AddedDateTimeTextBox_Label As Controls.Labels.Label
        ''' <summary>
        ''' Dates shown as text use MaskedDateTimeTextBox of DateTime?, which allows Nothing for an
        ''' empty date.
        ''' </summary>
        Property AddedDateTimeTextBox As TextBoxes.MaskedDateTimeTextBox(Of DateTime?)
        Property BuildTypeIDComboBox_Label As Controls.Labels.Label
        ''' <summary>
        ''' Every field whose name ends in ID, apart from the JobID and QuoteID values above, uses a
        ''' ComboBox.
        ''' </summary>
        Property BuildTypeIDComboBox As ComboBoxes.ComboBox
        Property CabTypeIDComboBox_Label As Controls.Labels.Label
        Property CabTypeIDComboBox As ComboBoxes.ComboBox
        Property ChassisColourTextBox_Label As Controls.Labels.Label
        Property ChassisColourTextBox As TextBoxes.NonMaskedTextBox
        Property ChassisNoTextBox_Label As Controls.Labels.Label
        Property ChassisNoTextBox As TextBoxes.NonMaskedTextBox
        Property ClientIDComboBox_Label As Controls.Labels.Label
        Property ClientIDComboBox As ComboBoxes.ComboBox
        Property CompletionDateTextBox_Label As Controls.Labels.Label
        ''' <summary>
        ''' Completion date is a masked text box, while the start and target completion dates use
        ''' DatePicker controls.
        ''' </summary>
        Property CompletionDateTextBox As TextBoxes.MaskedDateTimeTextBox(Of DateTime?)
        Property EndClientIDComboBox_Label As Controls.Labels.Label
        Property EndClientIDComboBox As ComboBoxes.ComboBox
        Property FileLocationTextBox_Label As Controls.Labels.Label
        Property FileLocationTextBox As TextBoxes.NonMaskedTextBox
        Property GVWTextBox_Label As Controls.Labels.Label
        ''' <summary>
        ''' Numeric boxes are typed by their value: Decimal for GVW, prices and measurements,
        ''' Integer for counts, years and the job number.
        ''' </summary>
        Property GVWTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
        ''' <summary>
        ''' Each of the three DimensionType combo boxes, for height, length and width, goes with a
        ''' Decimal vehicle measurement box of the same name.
        ''' </summary>
        Property HeightDimensionTypeIDComboBox_Label As Controls.Labels.Label
        Property HeightDimensionTypeIDComboBox As ComboBoxes.ComboBox
        ''' <summary>
        ''' Three checkbox fields, each with its own caption label like the other inputs.
        ''' </summary>
        Property IsNextJobBatchCheckBox_Label As Controls.Labels.Label
        Property IsNextJobBatchCheckBox As Controls.CheckBoxes.CheckBox
        Property IsReadyToPurchaseCheckBox_Label As Controls.Labels.Label
        Property IsReadyToPurchaseCheckBox As Controls.CheckBoxes.CheckBox
        Property IsVehicleOnSiteCheckBox_Label As Controls.Labels.Label
        Property IsVehicleOnSiteCheckBox As Controls.CheckBoxes.CheckBox
        Property JobByUIDComboBox_Label As Controls.Labels.Label
        Property JobByUIDComboBox As ComboBoxes.ComboBox
        Property JobNoTextBox_Label As Controls.Labels.Label
        Property JobNoTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)
        Property JobPriceTextBox_Label As Controls.Labels.Label
        Property JobPriceTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
        ''' <summary>
        ''' The job status name is a plain text box, not a combo box like the ID fields.
        ''' </summary>
        Property JobStatusNameTextBox_Label As Controls.Labels.Label
        Property JobStatusNameTextBox As TextBoxes.NonMaskedTextBox
        Property LengthDimensionTypeIDComboBox_Label As Controls.Labels.Label
        Property LengthDimensionTypeIDComboBox As ComboBoxes.ComboBox
        Property ManufacturerIDComboBox_Label As Controls.Labels.Label
        Property ManufacturerIDComboBox As ComboBoxes.ComboBox
        Property NoOfAxlesTextBox_Label As Controls.Labels.Label
        Property NoOfAxlesTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)
        Property NotesTextBox_Label As Controls.Labels.Label
        Property NotesTextBox As TextBoxes.NonMaskedTextBox
        Property PORefTextBox_Label As Controls.Labels.Label
        Property PORefTextBox As TextBoxes.NonMaskedTextBox
        Property ProductionYearTextBox_Label As Controls.Labels.Label
        Property ProductionYearTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)
        ''' <summary>
        ''' The quote number is a free text box, unlike the job number, which is an Integer masked
        ''' box.
        ''' </summary>
        Property QuoteNoTextTextBox_Label As Controls.Labels.Label
        Property QuoteNoTextTextBox As TextBoxes.NonMaskedTextBox
        Property QuotePriceTextBox_Label As Controls.Labels.Label
        Property QuotePriceTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
        Property StartDateDatePicker_Label As Controls.Labels.Label
        Property StartDateDatePicker As Controls.DateTimePickers.DatePicker
        Property TargetCompletionDateDatePicker_Label As Controls.Labels.Label
        Property TargetCompletionDateDatePicker As Controls.DateTimePickers.DatePicker
        Property TotalOptionPriceExcVATTextBox_Label As Controls.Labels.Label
        Property TotalOptionPriceExcVATTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
        Property VehicleHeightTextBox_Label As Controls.Labels.Label
        Property VehicleHeightTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
        Property VehicleLengthTextBox_Label As Controls.Labels.Label
        Property VehicleLengthTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
        Property VehicleWidthTextBox_Label As Controls.Labels.Label
        Property VehicleWidthTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
        Property WidthDimensionTypeIDComboBox_Label As Controls.Labels.Label
        Property WidthDimensionTypeIDComboBox As ComboBoxes.ComboBox
        Property ClientContactIDComboBox_Label As Controls.Labels.Label
        Property ClientContactIDComboBox As ComboBoxes.ComboBox
        Property VehicleModelIDComboBox_Label As Controls.Labels.Label
        Property VehicleModelIDComboBox As ComboBoxes.ComboBox
        ''' <summary>
        ''' Additional notes have their own label and text box, separate from the notes field above.
        ''' </summary>
        Property AdditionalNotesTextBox_Label As Controls.Labels.Label
        Property AdditionalNotesTextBox As TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' Two grids, whose names match the job item and job option tabs and their Save/Cancel
        ''' pairs.
        ''' </summary>
        Property JobItemGrid As Grid
        Property JobOptionGrid As Grid

    End Interface

End Namespace
