Imports RalnoRo.WinForms.Controls.Base

Namespace Controls.CheckBoxes
    ''' <summary>
    ''' A tick box. ToggleStateChanged is raised on each change, by the user or by code, unless
    ''' WFSV.IsSuppressEvents is set.
    ''' </summary>
    Public Class CheckBox
        Inherits BaseControl

        Private ReadOnly _checkBox As New System.Windows.Forms.CheckBox With {.Dock = DockStyle.Fill}

        Public Event ToggleStateChanged(sender As Object, e As EventArgs)

        Public Sub New()
            MyBase.New()
            Me.Controls.Add(_checkBox)
            ' The inner box raises CheckedChanged for both user clicks and code that sets
            ' IsChecked, so both paths reach the same handler.
            AddHandler _checkBox.CheckedChanged, AddressOf CheckBox_CheckedChanged
        End Sub

        Public Property IsChecked As Boolean?
            Get
                Return _checkBox.Checked
            End Get
            Set(value As Boolean?)
                ' Nothing unticks the box, because GetValueOrDefault gives False, and the getter
                ' then returns False, never Nothing.
                _checkBox.Checked = value.GetValueOrDefault()
            End Set
        End Property

        ''' <summary>
        ''' The text is drawn beside the tick by the inner box rather than held in the host's own
        ''' Text.
        ''' </summary>
        Public Overrides Property Caption As String
            Get
                Return _checkBox.Text
            End Get
            Set(value As String)
                _checkBox.Text = value
            End Set
        End Property

        Public Property Label As String
            Get
                Return Caption
            End Get
            Set(value As String)
                Caption = value
            End Set
        End Property

        Private Sub CheckBox_CheckedChanged(sender As Object, e As EventArgs)
            ' A change made while events are suppressed is dropped rather than queued, so it is
            ' never reported later.
            If IsRaisingEvents Then RaiseEvent ToggleStateChanged(Me, e)
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            ' Focus passes to the inner box so that the keyboard can toggle it.
            _checkBox.Focus()
        End Sub
    End Class
End Namespace
