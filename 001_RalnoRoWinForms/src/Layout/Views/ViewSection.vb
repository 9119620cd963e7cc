Namespace Layout.Views
    ''' <summary>
    ''' A horizontal band of a screen, split into columns.
    ''' </summary>
    Public Class ViewSection
        Inherits BaseViewItem

        Public Property ViewColumns As New ViewItemList(Of ViewColumn)

        Public Sub AddViewColumn(viewColumn As ViewColumn)
            ViewColumns.Add(viewColumn)
        End Sub
    End Class
End Namespace
