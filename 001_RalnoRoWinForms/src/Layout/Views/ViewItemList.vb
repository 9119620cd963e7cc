Namespace Layout.Views
    ''' <summary>
    ''' The columns, rows or cells of a view item. The screens assign it a List or an array; a
    ''' List is kept as it is (later additions to it show), an array is copied.
    ''' </summary>
    Public Class ViewItemList(Of T)
        Inherits System.Collections.ObjectModel.Collection(Of T)

        Public Sub New()
            MyBase.New(New List(Of T))
        End Sub

        Private Sub New(items As IList(Of T))
            MyBase.New(items)
        End Sub

        Public Shared Widening Operator CType(items As List(Of T)) As ViewItemList(Of T)
            If items Is Nothing Then Return Nothing
            Return New ViewItemList(Of T)(items)
        End Operator

        Public Shared Widening Operator CType(items As T()) As ViewItemList(Of T)
            If items Is Nothing Then Return Nothing
            Return New ViewItemList(Of T)(New List(Of T)(items))
        End Operator
    End Class
End Namespace
