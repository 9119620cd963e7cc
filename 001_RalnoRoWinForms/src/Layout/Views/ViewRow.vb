Namespace Layout.Views
    ''' <summary>
    ''' A row of a column, holding cells left to right.
    ''' </summary>
    Public Class ViewRow
        Inherits BaseViewItem

        Public Property ViewCells As New ViewItemList(Of ViewCell)
    End Class
End Namespace
