' Wires the editor's Save, Cancel and three field-change events to BusinessLogic handlers. It is
' built once by Configuration.Initialise after Fields and BusinessLogic exist, which both must,
' since the handlers are taken from them.
Option Explicit On


Namespace PurchaseOrder.Editor
Public Class Controller
    Public Sub New(ByVal config As Configuration)
        With config
            AddHandler config.Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler config.Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler config.Fields.ScheduledDeliveryDateTimeDateTimePicker.ValueChanged, AddressOf .BusinessLogic.ScheduledDeliveryDateTimeDateTimePicker_ValueChanged
            AddHandler config.Fields.SupplierIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SupplierIDComboBox_SelectedValueChanged
            AddHandler config.Fields.IsAutoPopulateCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAutoPopulateCheckBox_ToggleStateChanged

        End With

    End Sub

End Class
End Namespace
