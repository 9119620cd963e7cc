' Routes this screen's user actions to the configuration's BusinessLogic by attaching its handlers
' to the Save and Close button clicks, both checkbox toggle changes and the communication-type
' combo's selection change, so nothing reacts until this constructor runs.
Namespace PurchaseOrder_Process.Editor
Public Class Controller
  Public Sub New(config As Configuration)
    With config
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click  
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click 
      AddHandler .Fields.Confirm_Purchase_OrderCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.Confirm_Purchase_OrderCheckBox_ToggleStateChanged 
      AddHandler .Fields.Send_Purchase_OrderCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.Send_Purchase_OrderCheckBox_ToggleStateChanged 
      AddHandler .Fields.CommTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CommTypeIDComboBox_SelectedValueChanged 
    End With
  End Sub
End Class
End Namespace
