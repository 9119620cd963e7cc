' Connects the editor's button clicks, check-box toggle, text changes and stock-location selection
' to their BusinessLogic handlers. It runs only from Configuration.Initialise, after both Fields
' and BusinessLogic exist.
Namespace Location.Editor
Public Class Controller

    Public Sub New(config As Configuration)

        ' The address, postcode, town and county boxes get no change handler here, and nothing
        ' here removes the handlers once they are attached.
        With config

            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.Main_EditAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITADDRESSBUTTON_Click
            AddHandler .Fields.Main_ExtPostcodeMapButton.Click, AddressOf .BusinessLogic.Main_ExtPostcodeMapButton_Click
            AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
            AddHandler .Fields.LocationNameTextBox.TextChanged, AddressOf .BusinessLogic.LocationNameTextBox_TextChanged
            AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
            AddHandler .Fields.PhoneNoTextBox.TextChanged, AddressOf .BusinessLogic.PhoneNoTextBox_TextChanged
            AddHandler .Fields.DefaultStockLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DefaultStockLocationIDComboBox_SelectedValueChanged

        End With
    End Sub
End Class
End Namespace
