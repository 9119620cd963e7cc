Imports RalnoRo.Reporting.Interfaces

Namespace Layout.Views
    ''' <summary>
    ''' One cell of a row: a control, or a report shown in a report viewer, or nothing (a spacer).
    ''' </summary>
    Public Class ViewCell
        Inherits BaseViewItem

        Public Property Control As Control
        Public Property Report As IReport
    End Class
End Namespace
