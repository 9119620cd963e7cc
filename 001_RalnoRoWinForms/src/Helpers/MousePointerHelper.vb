Namespace Helpers
    ''' <summary>
    ''' The wait cursor while the program works. Calls nest: the cursor returns to normal when
    ''' every Show has had its Hide.
    ''' </summary>
    Public NotInheritable Class MousePointerHelper
        Private Shared _depth As Integer = 0

        Public Shared ReadOnly Property IsHourGlassShown As Boolean
            Get
                Return _depth > 0
            End Get
        End Property

        Public Shared Sub ShowUIHourGlass()
            _depth += 1
            Application.UseWaitCursor = True
            Cursor.Current = Cursors.WaitCursor
        End Sub

        Public Shared Sub HideUIHourGlass()
            If _depth > 0 Then _depth -= 1
            If _depth = 0 Then
                Application.UseWaitCursor = False
                Cursor.Current = Cursors.Default
            End If
        End Sub
    End Class
End Namespace
