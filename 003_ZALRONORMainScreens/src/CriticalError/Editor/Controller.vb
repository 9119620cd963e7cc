' Connects the Save, Cancel and notes TextChanged events to BusinessLogic once, at construction,
' so Fields and BusinessLogic must already exist.
Namespace CriticalError.Editor
Public Class Controller
    Public Sub New(config As Configuration)
        With config
            AddHandler config.Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler config.Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler config.Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
        End With
    End Sub
End Class
End Namespace
