Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace Login_TwoFactorValidate.Editor
    ''' <summary>
    ''' Wires control events to BusinessLogic. Each new Controller attaches another set of handlers.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' All wiring happens in this constructor; the instance keeps no reference to config and
        ''' has no method that removes these handlers, so each one stays attached to its control.
        ''' </summary>
        Public Sub New(config As Configuration)
            With config

                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                ' Each edit of the access code, down to a single keystroke, goes straight to
                ' BusinessLogic as it happens.
                AddHandler .Fields.AccessCodeTextBox.TextChanged, AddressOf .BusinessLogic.AccessCodeTextBox_TextChanged
                AddHandler .Fields.IsTrustDeviceCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsTrustDeviceCheckBox_ToggleStateChanged

            End With

        End Sub

    End Class
End Namespace
