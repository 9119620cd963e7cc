' Connects the dialog's events to BusinessLogic: the Save and Cancel clicks, and text changes in
' the confirm, current and new password boxes. The constructor reads config.Fields and
' config.BusinessLogic, so both must already exist; Configuration.Initialise creates them before
' the Controller.
Imports RalnoRo.WinForms.Controls


Namespace DBUserPassword.Editor
Public Class Controller
    Public Sub New(config As Configuration)
        With config
            AddHandler config.Fields.MainSaveButton.Click,
                    AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler config.Fields.MainCancelButton.Click,
                    AddressOf .BusinessLogic.CancelButton_Click


            AddHandler .Fields.Confirm_New_PasswordTextBox.TextChanged,
                    AddressOf .BusinessLogic.Confirm_New_PasswordTextBox_TextChanged

            AddHandler .Fields.Enter_Current_PasswordTextBox.TextChanged,
                    AddressOf .BusinessLogic.Enter_Current_PasswordTextBox_TextChanged

            AddHandler .Fields.UserPasswordTextBox.TextChanged,
                    AddressOf .BusinessLogic.UserPasswordTextBox_TextChanged

        End With
    End Sub

End Class
End Namespace
