' Connects the Save and Cancel button clicks and the actual quantity and notes text changes to
' their BusinessLogic handlers; it needs Fields and BusinessLogic created beforehand.
Namespace Stock_Correction.Editor
    Public Class Controller

        Public Sub New(ByVal config As Configuration)

            With config
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.ActualQtyTextBox.TextChanged, AddressOf .BusinessLogic.ActualQtyTextBox_TextChanged
                AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
            End With
        End Sub

    End Class
End Namespace
