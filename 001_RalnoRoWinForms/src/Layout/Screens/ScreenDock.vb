Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels

Namespace Layout.Screens
    ''' <summary>
    ''' The main window's dock of screen tabs, with the lookups the screens use on the screen on
    ''' view (the open dialog's, while there is one).
    ''' </summary>
    Public Class ScreenDock
        Inherits Telerik.WinControls.UI.Docking.RadDock

        ''' <summary>
        ''' Raised by MainForm around the dock changes it makes itself.
        ''' </summary>
        Public Property IgnoreChangedEvent As Boolean = False

        ''' <summary>
        ''' The Name of the window that was active before the last screen was opened.
        ''' </summary>
        Public Property LastScreen As String

        Public Sub New()
            MyBase.New()
            ' The dock fills the main window's right-hand panel.
            Me.Dock = DockStyle.Fill
        End Sub

        ''' <summary>
        ''' The layout panel of that id in the open dialog or, with none open, in the active
        ''' screen; Nothing when there is none.
        ''' </summary>
        Public Function GetLayoutPanel(id As String) As LayoutPanel
            Dim screenPanel As LayoutPanel = Nothing

            If App.MainForm IsNot Nothing AndAlso App.MainForm.CurrentDialog IsNot Nothing Then
                screenPanel = App.MainForm.CurrentDialog.ScreenPanel
            ElseIf TypeOf ActiveWindow Is ScreenWindow Then
                screenPanel = CType(ActiveWindow, ScreenWindow).ScreenPanel
            End If

            If screenPanel Is Nothing Then Return Nothing
            Return screenPanel.FindPanelById(id)
        End Function

        ''' <summary>
        ''' The column style that sizes the layout panel of that id within its parent panel, so a
        ''' screen can widen or narrow it (the filter panels); Nothing when there is none.
        ''' </summary>
        Public Function GetColumnByLayoutPanel(id As String) As ColumnStyle
            Dim panel As LayoutPanel = GetLayoutPanel(id)
            If panel Is Nothing Then Return Nothing

            Dim parent As TableLayoutPanel = TryCast(panel.Parent, TableLayoutPanel)
            If parent Is Nothing Then Return Nothing

            Dim column As Integer = parent.GetColumn(panel)
            If column < 0 OrElse column >= parent.ColumnStyles.Count Then Return Nothing
            Return parent.ColumnStyles(column)
        End Function
    End Class
End Namespace
