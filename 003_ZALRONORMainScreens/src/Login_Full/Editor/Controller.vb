' Connects the login screen's controls to its business logic: OK and Cancel clicks, and text
' changes in the database, password, server and user name boxes, go to matching BusinessLogic
' handlers. The handlers are attached once, when Configuration.Initialise constructs this class,
' and Fields and BusinessLogic must already exist by then.
Option Explicit On
Option Infer Off
Option Strict On

Imports ZALRONOR.Common.Constants.GlobalConstant
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings


Namespace Login_Full.Editor
    Public Class Controller

        Public Sub New(ByVal config As Configuration)

            With config

                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.DatabaseNameTextBox.TextChanged, AddressOf .BusinessLogic.DatabaseNameTextBox_TextChanged
                AddHandler .Fields.PasswordNameTextBox.TextChanged, AddressOf .BusinessLogic.PasswordNameTextBox_TextChanged
                AddHandler .Fields.ServerNameTextBox.TextChanged, AddressOf .BusinessLogic.ServerNameTextBox_TextChanged
                AddHandler .Fields.UserNameTextBox.TextChanged, AddressOf .BusinessLogic.UserNameTextBox_TextChanged
            End With

        End Sub

    End Class

End Namespace
