' Wires the save and cancel clicks, quantity text changes and target-job selection changes to
' their BusinessLogic handlers; Configuration.Initialise builds it once, after Fields and
' BusinessLogic exist.
Namespace StockAllocation_Transfer.Editor
	Public Class Controller

		Public Sub New(ByVal config As Configuration)

			With config
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

				AddHandler .Fields.ItemQtyTextBox.TextChanged, AddressOf .BusinessLogic.ItemQtyTextBox_TextChanged
				AddHandler .Fields.ToJobIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ToJobIDComboBox_SelectedValueChanged

			End With
		End Sub

	End Class

End Namespace
