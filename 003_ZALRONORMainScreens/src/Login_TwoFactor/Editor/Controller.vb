' Connects the save and cancel button clicks and the combo box's selection changes to their
' BusinessLogic handlers. Configuration.Initialise creates it once, after Fields and BusinessLogic
' exist.
Imports Ralnoro.WinForms.Controls
Imports Ralnoro.WinForms.Controls.Buttons
Imports Ralnoro.WinForms.Controls.CurrencyInput
Namespace Login_TwoFactor.Editor
Public Class Controller

    Public Sub New(config As Configuration)
        With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.TwoFactorTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TwoFactorTypeIDComboBox_SelectedValueChanged
        End With
    End Sub
End Class
End Namespace
