' Connects the editor's controls to BusinessLogic. Its constructor subscribes the Save and Cancel
' clicks and each input's change event (TextChanged for text boxes, ToggleStateChanged for the
' check box, SelectedValueChanged for the combo box) to the matching BusinessLogic handler. It
' keeps no state after construction. It needs Configuration's Fields and BusinessLogic to exist
' already, which Initialise ensures by creating them first.
Namespace RemoteServer.Editor
Public Class Controller

	''' <summary>
	''' Handlers are added each time a Controller is built, so building two for one Configuration
	''' would run every handler twice.
	''' </summary>
	Sub New(ByVal config As Configuration)
		With config
			' Tie event handlers to SAVE and CANCEL buttons
			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			' Tie event handlers to controls
			AddHandler .Fields.AdminNameTextBox.TextChanged, AddressOf .BusinessLogic.AdminNameTextBox_TextChanged
			AddHandler .Fields.DisplayNameTextBox.TextChanged, AddressOf .BusinessLogic.DisplayNameTextBox_TextChanged
			AddHandler .Fields.EmailSignatureTextBox.TextChanged, AddressOf .BusinessLogic.EmailSignatureTextBox_TextChanged
			AddHandler .Fields.IsSecureCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSecureCheckBox_ToggleStateChanged
			AddHandler .Fields.LoginPasswordTextBox.TextChanged, AddressOf .BusinessLogic.LoginPasswordTextBox_TextChanged
			AddHandler .Fields.PortTextBox.TextChanged, AddressOf .BusinessLogic.PortTextBox_TextChanged
			AddHandler .Fields.RootFolderTextBox.TextChanged, AddressOf .BusinessLogic.RootFolderTextBox_TextChanged
			AddHandler .Fields.ServerNameTextBox.TextChanged, AddressOf .BusinessLogic.ServerNameTextBox_TextChanged
			AddHandler .Fields.ServerTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServerTypeIDComboBox_SelectedValueChanged
			AddHandler .Fields.UNCFolderTextBox.TextChanged, AddressOf .BusinessLogic.UNCFolderTextBox_TextChanged
			AddHandler .Fields.UserNameTextBox.TextChanged, AddressOf .BusinessLogic.UserNameTextBox_TextChanged

		End With
	End Sub

End Class
End Namespace
