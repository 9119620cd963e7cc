' Declares what the product details screen's Fields class exposes beyond the shared RalnoRo
' IFields contract, so shared screen code can reach these controls and values through the
' interface. The members are header labels, a tab strip with two tabs and their buttons, nullable
' identifiers and a flag, the editable controls with their labels, and the product option grid.
' Each editable control has a matching label property named after it plus "_Label".
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace Product.Details

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        Property AppScreenID As Integer?
        ''' <summary>
        ''' The main tab and the product option tab each have their own save and cancel buttons
        ''' below, rather than one pair for the whole screen.
        ''' </summary>
        Property Tabs As TabStrip
        Property MainTab As Tab
        Property ProductOptionTab As Tab
        Property MainSaveButton As Button
        Property MainCancelButton As Button
        Property ProductOptionSaveButton As Button
        Property ProductOptionCancelButton As Button
        Property AddProductButton As Button
        Property DeleteButton As Button
        Property ViewSupplierProductButton As Button
        ''' <summary>
        ''' These are nullable, so Nothing is a separate state from any value; HasProductOption can
        ''' be True, False or Nothing, and callers must check HasValue before reading any of them.
        ''' </summary>
        Property ClientID As Integer?
        Property EndClientID As Integer?
        Property HasProductOption As Boolean?
        Property ProductID As Integer?
        Property DefaultStockLocationIDComboBox_Label As Label
        Property DefaultStockLocationIDComboBox As ComboBox
        Property IsActiveCheckBox_Label As Label
        Property IsActiveCheckBox As CheckBox
        Property IsConsumableCheckBox_Label As Label
        Property IsConsumableCheckBox As CheckBox
        Property NotesTextBox_Label As Label
        Property NotesTextBox As NonMaskedTextBox
        Property ProductCodeTextBox_Label As Label
        Property ProductCodeTextBox As NonMaskedTextBox
        Property ProductNameTextBox_Label As Label
        Property ProductNameTextBox As NonMaskedTextBox
        Property ProductNoTextBox_Label As Label
        ''' <summary>
        ''' This box is typed for whole numbers, while TargetQtyTextBox below holds a Decimal, so a
        ''' quantity such as 2.5 fits only the target quantity box.
        ''' </summary>
        Property ProductNoTextBox As MaskedNumericTextBox(Of Integer)
        Property ProductTypeIDComboBox_Label As Label
        Property ProductTypeIDComboBox As ComboBox
        Property TargetQtyTextBox_Label As Label
        Property TargetQtyTextBox As MaskedNumericTextBox(Of Decimal)
        Property ProductOptionGrid As Grid

    End Interface

End Namespace
