Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons

Namespace JobProductItem.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' The Fields class starts this at 2352. Because the property is settable, code holding
        ''' IFields can still overwrite it.
        ''' </summary>
        Property AppScreenID As Integer?
        Property MainSaveButton As Button
        Property MainCancelButton As Button
        ''' <summary>
        ''' The JobProduct editor declares no Delete button, but this editor does. In Fields it is a
        ''' data action in the "Bill of Materials" group, as Save is.
        ''' </summary>
        Property MainDeleteButton As Button
        ''' <summary>
        ''' IsNotCurrent, HasOpenProductionList and the IDs are nullable, and Fields starts them at
        ''' Nothing. A Boolean test must therefore treat Nothing as a third case, separate from True
        ''' and False.
        ''' </summary>
        Property JobProductItemID As Integer?
        Property IsNotCurrent As Boolean?
        Property ItemQtyTextBox_Label As Label
        ''' <summary>
        ''' The Decimal type lets the quantity be fractional, for example 2.5, as long as it stays
        ''' inside the bounds Fields sets.
        ''' </summary>
        Property ItemQtyTextBox As MaskedNumericTextBox(Of Decimal)
        Property ProductOptionIDComboBox_Label As Label
        Property ProductOptionIDComboBox As ComboBox
        Property HasOpenProductionList As Boolean?
        ''' <summary>
        ''' No control backs JobProductID, ProductFullName or ProductID. Fields leaves all three at
        ''' Nothing, so they hold a value only once something assigns one.
        ''' </summary>
        Property JobProductID As Integer?
        Property ProductFullName As String
        Property ProductID As Integer?

    End Interface

End Namespace
