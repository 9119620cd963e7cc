Namespace Layout.Views
    ''' <summary>
    ''' Size, colours, padding and id shared by every part of a view definition. LayoutPanel turns
    ''' the sizes into the row and column styles of the panel that holds the item; unset sizes
    ''' take the whole space (100 percent).
    ''' </summary>
    Public MustInherit Class BaseViewItem
        Public Property Id As String
        Public Property WidthSizeType As SizeType = SizeType.Percent
        Public Property Width As Single = 100
        Public Property HeightSizeType As SizeType = SizeType.Percent
        Public Property Height As Single = 100
        Public Property ForeColor As Color?
        Public Property BackColor As Color?
        Public Property Padding As Padding?
    End Class
End Namespace
