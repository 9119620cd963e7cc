' On construction, connects the save and cancel clicks and the notes and quantity text changes to
' their BusinessLogic handlers, so it must be built after both exist.
Namespace Stock_Scrap.Editor
Public Class Controller
    Public Sub New(ByVal config As Configuration)
        With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
            AddHandler .Fields.StockQtyTextBox.TextChanged, AddressOf .BusinessLogic.StockQtyTextBox_TextChanged

        End With
    End Sub
End Class
End Namespace
