' Connects the details screen controls to their BusinessLogic handlers; all wiring happens in the
' constructor and the class keeps no state. The configuration passed in must already hold its
' Fields and BusinessLogic, because every AddHandler reads them. Events cover tab changes, save,
' cancel, add, copy and delete buttons, the item grid, the product type filter and each edit
' control. Nothing here removes the handlers, so creating a second Controller for the same
' configuration would attach each handler again.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.IconButtons
Imports RalnoRo.WinForms.Controls.Tabs
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.MaskedTextBoxes
Imports RalnoRo.WinForms.Controls.RadioButtons
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports ZALRONOR.Common.Enums
Imports ZALRONOR.Common.Constants
Imports ZALRONOR.Common.Helpers.RENNONOR

Namespace ProductSelection.Details

Public Class Controller


    Public Sub New(config As Configuration)
        With config
            ' Tab changes go to BusinessLogic.TabChanged, which is separate from the Refresh logic
            ' in Configuration.
            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            ' Both cancel buttons share CancelButton_Click, while each tab has its own save
            ' handler.
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.ProductSelectionItemSaveButton.Click, AddressOf .BusinessLogic.ProductSelectionItemSaveButton_Click
            AddHandler .Fields.ProductSelectionItemCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.AddProductSelectionButton.Click, AddressOf .BusinessLogic.ADDPRODUCTSELECTIONBUTTON_Click
            AddHandler .Fields.EditProductSelectionCopyButton.Click, AddressOf .BusinessLogic.EDITPRODUCTSELECTIONCOPYBUTTON_Click
            AddHandler .Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click

            ' The grid reports button clicks, changes, focus loss, cell edits, editor setup and
            ' row clicks to separate handlers.
            AddHandler .Fields.ProductSelectionItemGrid.ButtonClick, AddressOf .BusinessLogic.ProductSelectionItemGrid_ButtonClick
            AddHandler .Fields.ProductSelectionItemGrid.GridChanged, AddressOf .BusinessLogic.ProductSelectionItemGrid_GridChanged
            AddHandler .Fields.ProductSelectionItemGrid.Leave, AddressOf .BusinessLogic.ProductSelectionItemGrid_Leave
            AddHandler .Fields.ProductSelectionItemGrid.CellValueChanged, AddressOf .BusinessLogic.ProductSelectionItemGrid_CellValueChanged
            AddHandler .Fields.ProductSelectionItemGrid.CellEditorInitialised, AddressOf .BusinessLogic.ProductSelectionItemGrid_CellEditorInitialised
            AddHandler .Fields.ProductSelectionItemGrid.RowClick, AddressOf .BusinessLogic.ProductSelectionItemGrid_RowClick


            ' The product type filter on the item tab is wired alongside the main tab edit
            ' controls, each to its own change handler.
            AddHandler .Fields.ProductSelectionItem_ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductSelectionItem_ProductTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDComboBox_SelectedValueChanged
            AddHandler .Fields.EndClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.EndClientIDComboBox_SelectedValueChanged
            AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
            AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
            AddHandler .Fields.ProductNameTextBox.TextChanged, AddressOf .BusinessLogic.ProductNameTextBox_TextChanged
        End With
    End Sub

End Class

End Namespace
