' Wires the login dialog's controls to BusinessLogic when it is built: button clicks go to the OK
' and Cancel handlers, and text changes in both boxes and the instance combo's selection change go
' to their change handlers.
Namespace Login_Instance.Editor

    Public Class Controller


        ' **** Constructors

#Region " New "
        Public Sub New(ByVal config As Configuration)

            With config

                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.PasswordNameTextBox.TextChanged, AddressOf .BusinessLogic.PasswordNameTextBox_TextChanged
                AddHandler .Fields.UserNameTextBox.TextChanged, AddressOf .BusinessLogic.UserNameTextBox_TextChanged
                AddHandler .Fields.AppInstanceComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AppInstanceComboBox_SelectedValueChanged


            End With

        End Sub
#End Region

    End Class

End Namespace
