' Ties the screen's buttons and the name text box to their handlers in BusinessLogic, so clicks
' and typing reach the business layer.
Namespace ProductOption.Editor
	Public Class Controller
		''' <summary>
		''' Controller
		''' </summary>
		Sub New(config As ZALRONOR.Main.Screens.ProductOption.Editor.Configuration)
			' Configuration.Initialise creates this only after Fields and BusinessLogic exist,
			' because this block reads both.
			With config
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.ProductOptionNameTextBox.TextChanged, AddressOf .BusinessLogic.ProductOptionNameTextBox_TextChanged
			End With
		End Sub
	End Class
End Namespace
