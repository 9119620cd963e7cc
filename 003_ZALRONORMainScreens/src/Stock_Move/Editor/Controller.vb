' Attaches the editor's save, cancel, quantity and destination controls to their BusinessLogic
' handlers on construction. Configuration.Initialise must create Fields and BusinessLogic first.
Imports ZALRONOR.Common.Structures

Imports ZALRONOR.Common

Namespace Stock_Move.Editor
Public Class Controller

  Public Sub New(ByVal config As Configuration)
    With config
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

      AddHandler .Fields.StockQtyTextBox.TextChanged, AddressOf .BusinessLogic.StockQtyTextBox_TextChanged
      AddHandler .Fields.ToStockLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ToStockLocationIDComboBox_SelectedValueChanged

    End With
  End Sub
  
End Class
End Namespace
