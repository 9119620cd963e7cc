' Wires the save and cancel buttons, both combo boxes and the product name textbox to their
' BusinessLogic handlers. It must be built after Fields and BusinessLogic exist, as Initialise
' ensures.
Namespace ProductSelection.Editor

Public Class Controller

  Public Sub New(config As Configuration)
    With config
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

      'COMBOBOX
      AddHandler config.Fields.ClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDComboBox_SelectedValueChanged
      AddHandler config.Fields.EndClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.EndClientIDComboBox_SelectedValueChanged

      'TEXTBOX
      AddHandler config.Fields.NewProductNameTextBox.TextChanged, AddressOf .BusinessLogic.NewProductNameTextBox_TextChanged
    End With
  End Sub

End Class

End Namespace
