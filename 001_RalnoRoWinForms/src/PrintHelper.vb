' Prints a list of reports, each through its own ReportHelper, all with one shared set of printer
' settings. When no settings are passed, a print dialog asks for them; cancelling leaves the
' settings Nothing and nothing is printed. An empty list prints nothing but still shows the
' dialog.
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Interfaces

Public Class PrintHelper

    Public Shared Sub PrintReportList(reportList As List(Of IReport), Optional printerSettings As Printing.PrinterSettings = Nothing)
        If printerSettings Is Nothing Then
            Dim printSettingsDialog As PrintDialog = New PrintDialog()
            printSettingsDialog.AllowSomePages = True
            printSettingsDialog.AllowCurrentPage = False
            printSettingsDialog.UseEXDialog = True

            If printSettingsDialog.ShowDialog() = DialogResult.OK Then
                printerSettings = printSettingsDialog.PrinterSettings
            End If

            printSettingsDialog.Dispose()
        End If

        If Not printerSettings Is Nothing Then
            For Each report As IReport In reportList
                Dim repHelper = New ReportHelper(report)
                repHelper.Print(printerSettings)
            Next
        End If
    End Sub
End Class
