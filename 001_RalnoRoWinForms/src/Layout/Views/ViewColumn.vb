Namespace Layout.Views
    ''' <summary>
    ''' A column of a section, holding rows top to bottom.
    ''' </summary>
    Public Class ViewColumn
        Inherits BaseViewItem

        Public Property ViewRows As New ViewItemList(Of ViewRow)

        Public Sub AddViewRow(viewRow As ViewRow)
            ViewRows.Add(viewRow)
        End Sub

        ''' <summary>
        ''' Adds an empty row that takes the space left in the column.
        ''' </summary>
        Public Sub AddRow()
            ViewRows.Add(New ViewRow)
        End Sub
    End Class
End Namespace
