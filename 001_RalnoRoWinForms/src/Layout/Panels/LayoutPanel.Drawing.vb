Namespace Layout.Panels
    Partial Public Class LayoutPanel

        Private _isDrawingSuspended As Boolean = False

        ''' <summary>
        ''' Stops the panel from laying out until ResumeDrawing. Calls do not nest: one
        ''' ResumeDrawing ends any number of SuspendDrawing calls.
        ''' </summary>
        Public Sub SuspendDrawing()
            If _isDrawingSuspended Then Exit Sub
            _isDrawingSuspended = True
            Me.SuspendLayout()
        End Sub

        Public Sub ResumeDrawing()
            If Not _isDrawingSuspended Then Exit Sub
            _isDrawingSuspended = False
            Me.ResumeLayout(True)
            Me.Invalidate(True)
        End Sub

    End Class
End Namespace
