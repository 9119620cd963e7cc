Imports RalnoRo.WinForms.Layout.Panels

Namespace Layout.Screens
    ''' <summary>
    ''' The dock tab of a screen opened with MainForm.OpenScreen. Its Name is the full name of the
    ''' screen's Configuration type, so a dock window leads back to its configuration.
    ''' </summary>
    Public Class ScreenWindow
        Inherits Telerik.WinControls.UI.Docking.DocumentWindow

        Public Property ScreenPanel As LayoutPanel
        Public Property Configuration As Base.Configuration

        Public Sub New(name As String, title As String)
            MyBase.New()
            Me.Name = name
            Me.Text = title
        End Sub
    End Class
End Namespace
