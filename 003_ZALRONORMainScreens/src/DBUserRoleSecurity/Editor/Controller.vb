' Attaches the save, close and permission-type combo events to BusinessLogic handlers once, so
' Fields and BusinessLogic must exist beforehand.
Namespace DBUserRoleSecurity.Editor
Public Class Controller

    Public Sub New(config As Configuration)
        With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.PermissionTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PermissionTypeIDComboBox_SelectedValueChanged
        End With
    End Sub

End Class
End Namespace
