' Connects the product details controls to handlers on the configuration's BusinessLogic. All the
' wiring is done once in the constructor, which reads config.Fields and config.BusinessLogic, so
' both must already exist. Configuration.Initialise makes sure of this by creating them first.
Namespace Product.Details
    Public Class Controller

        ''' <summary>
        ''' No handlers are removed here. Initialise creates the Controller only while it is
        ''' Nothing, so each handler is attached once per configuration.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            With config

                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                ' Both cancel buttons, on the Main and ProductOption tabs, share the single
                ' CancelButton_Click handler.
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ProductOptionSaveButton.Click, AddressOf .BusinessLogic.ProductOptionSaveButton_Click
                AddHandler .Fields.ProductOptionCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.AddProductButton.Click, AddressOf .BusinessLogic.ADDPRODUCTBUTTON_Click
                AddHandler .Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.ViewSupplierProductButton.Click, AddressOf .BusinessLogic.VIEWSUPPLIERPRODUCTBUTTON_Click

                AddHandler .Fields.ProductOptionGrid.ButtonClick, AddressOf .BusinessLogic.ProductOptionGrid_ButtonClick
                AddHandler .Fields.ProductOptionGrid.GridChanged, AddressOf .BusinessLogic.ProductOptionGrid_GridChanged
                AddHandler .Fields.ProductOptionGrid.Leave, AddressOf .BusinessLogic.ProductOptionGrid_Leave
                AddHandler .Fields.ProductOptionGrid.CellEditorInitialised, AddressOf .BusinessLogic.ProductOptionGrid_CellEditorInitialised
                AddHandler .Fields.ProductOptionGrid.RowClick, AddressOf .BusinessLogic.ProductOptionGrid_RowClick

                ' Change handlers are attached for the editable fields. The product code and
                ' product number text boxes get none here.
                AddHandler .Fields.DefaultStockLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DefaultStockLocationIDComboBox_SelectedValueChanged
                AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
                AddHandler .Fields.IsConsumableCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsConsumableCheckBox_ToggleStateChanged
                AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
                AddHandler .Fields.ProductNameTextBox.TextChanged, AddressOf .BusinessLogic.ProductNameTextBox_TextChanged
                AddHandler .Fields.ProductTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.TargetQtyTextBox.TextChanged, AddressOf .BusinessLogic.TargetQtyTextBox_TextChanged

            End With

        End Sub
    End Class

End Namespace
