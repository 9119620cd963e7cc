' Connects the editor's button clicks and field changes to BusinessLogic handlers, so all user
' input on the screen is handled there.
#If Not QuoteApp Then

Namespace PurchaseOrderLine_Delivery.Editor


Public Class Controller

    ''' <summary>
    ''' Needs config.Fields and config.BusinessLogic to be built already. Each Controller adds one
    ''' subscription per event.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.DeliveryQtyTextBox.TextChanged, AddressOf .BusinessLogic.DeliveryQtyTextBox_TextChanged
            AddHandler .Fields.DeliveryStockLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DeliveryStockLocationIDComboBox_SelectedValueChanged
            AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
            AddHandler .Fields.FaultyQtyTextBox.TextChanged, AddressOf .BusinessLogic.FaultyQtyTextBox_TextChanged
            AddHandler .Fields.NonDeliveryQtyTextBox.TextChanged, AddressOf .BusinessLogic.NonDeliveryQtyTextBox_TextChanged
            AddHandler .Fields.RejectQtyTextBox.TextChanged, AddressOf .BusinessLogic.RejectQtyTextBox_TextChanged
        End With
    End Sub

End Class
End Namespace

#End If
