Imports RalnoRo.WinForms.Settings

Namespace Helpers
    ''' <summary>
    ''' The program's message boxes, titled with the application's title and owned by the top
    ''' open form. isCritical shows the error icon instead of the information icon.
    ''' </summary>
    Public NotInheritable Class MessageBoxHelper

        Private Shared Function Owner() As IWin32Window
            ' Form.ActiveForm is Nothing when no form of the program is active, and then the box
            ' has no owner.
            Return Form.ActiveForm
        End Function

        Private Shared Function Show(message As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            ' The wait cursor is dropped while the box is open and shown again in Finally, even
            ' when Show throws.
            Dim wasWaiting As Boolean = MousePointerHelper.IsHourGlassShown
            If wasWaiting Then MousePointerHelper.HideUIHourGlass()
            Try
                Return MessageBox.Show(Owner(), message, WFSV.AppTitle, buttons, icon)
            Finally
                If wasWaiting Then MousePointerHelper.ShowUIHourGlass()
            End Try
        End Function

        Public Shared Function ShowOK(message As String, Optional isCritical As Boolean = False) As DialogResult
            Return Show(message, MessageBoxButtons.OK, If(isCritical, MessageBoxIcon.Error, MessageBoxIcon.Information))
        End Function

        Public Shared Function ShowYesNo(message As String, Optional isCritical As Boolean = False) As DialogResult
            ' A critical question gets the warning icon, not the error icon that ShowOK uses.
            Return Show(message, MessageBoxButtons.YesNo, If(isCritical, MessageBoxIcon.Warning, MessageBoxIcon.Question))
        End Function

        Public Shared Function ShowOKCancel(message As String, Optional isCritical As Boolean = False) As DialogResult
            Return Show(message, MessageBoxButtons.OKCancel, If(isCritical, MessageBoxIcon.Warning, MessageBoxIcon.Question))
        End Function
    End Class
End Namespace
