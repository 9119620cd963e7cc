Namespace PurchaseOrder_Delivery.Editor

	''' <summary>
	''' Holds logic concerned with event hookups.
	''' </summary>
	Public Class Controller

		''' <summary>
		''' config.Fields and config.BusinessLogic must already exist. Both buttons route to
		''' BusinessLogic.
		''' </summary>
		Public Sub New(ByVal config As Configuration)

			With config

				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

			End With

		End Sub

	End Class

End Namespace
