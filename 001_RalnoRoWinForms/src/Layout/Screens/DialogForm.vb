' A fixed-size dialog: its minimum and maximum sizes equal its size, so it cannot be resized, and
' its title bar has no close button. Function keys and selected Alt and Ctrl shortcuts are passed
' to the Configuration's KeyDown and marked handled. Closing the dialog deregisters it from
' MainForm. ScreenPanel and Configuration must be assigned before the dialog is shown, because
' Shown and KeyDown use them.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace Layout.Screens
    Public Class DialogForm : Inherits BaseForm
        Public Property HasCustomFocus As Boolean = False

        Public ScreenPanel As LayoutPanel
        Public Configuration As Base.Configuration

        Public Sub New(width As Integer, height As Integer)
            Me.Icon = MainForm.DialogIcon
            Me.KeyPreview = True
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.MinimizeBox = False
            Me.MaximizeBox = False

            ' With no active form, the null-conditional yields Nothing, which If treats as False,
            ' so the dialog keeps its taskbar entry.
            If Form.ActiveForm?.Visible Then
                Me.ShowInTaskbar = False
            End If

            Me.FormElement.TitleBar.CloseButton.Visibility = Telerik.WinControls.ElementVisibility.Collapsed
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.BackColor = SystemColors.ControlLightLight

            Me.Text = WFSV.AppTitle

            Me.Height = height
            Me.Width = width

            Me.MaximumSize = Me.Size
            Me.MinimumSize = Me.Size
        End Sub

        Protected Sub Form_Shown(sender As Object, e As EventArgs) Handles Me.Shown
            If (Not HasCustomFocus AndAlso Configuration.InitialControl Is Nothing) Then
                ' With no custom focus and no configured initial control, focus moves to the next
                ' tab-stop control after the header panel, searching nested controls and wrapping
                ' around.
                Me.SelectNextControl(ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.HEADER_PANEL), True, True, True, True)
            End If
        End Sub

        Private Sub Dialog_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
            ' And binds tighter than Or, so each letter counts only with Alt held and the
            ' close-tab key only with Ctrl held. KeyPreview lets the form see these keys before
            ' its child controls do.
            If e.KeyCode = Keys.F1 Or
               e.KeyCode = Keys.F2 Or
               e.KeyCode = Keys.F3 Or
               e.KeyCode = Keys.F4 Or
               e.KeyCode = Keys.F5 Or
               e.KeyCode = Keys.F6 Or
               e.KeyCode = Keys.F7 Or
               e.KeyCode = Keys.F8 Or
               e.KeyCode = Keys.F9 Or
               e.KeyCode = Keys.F10 Or
               e.KeyCode = Keys.F11 Or
               e.KeyCode = Keys.F12 Or
               e.KeyCode = Keys.L And e.Alt Or
               e.KeyCode = Keys.F And e.Alt Or
               e.KeyCode = Keys.C And e.Alt Or
               e.KeyCode = Keys.S And e.Alt Or
               e.KeyCode = WFSV.CloseTabKeys And e.Control Then

                PassThroughKeyDown(e)
            End If
        End Sub

        Sub PassThroughKeyDown(keyEventArgs As KeyEventArgs)
            Configuration.KeyDown(keyEventArgs)

            ' Marking the key handled after Configuration has seen it stops it going any further.
            keyEventArgs.Handled = True
        End Sub

        Private Sub Dialog_FormClosed() Handles Me.FormClosed
            MainForm.DeregisterOpenDialog()
        End Sub
    End Class
End Namespace
