Imports RalnoRo.Reporting.Helpers

Namespace Controls.ReportViewers

    ''' <summary>
    ''' Shows a report's pages in a report tab, with a bar to save the report as its file (PDF,
    ''' or Excel for an Excel report) and to print it.
    ''' </summary>
    Public Class ReportViewer

        ''' <summary>
        ''' Holds the report's document, its file name and whether it is an Excel report; the bar's
        ''' buttons and the page rendering all go through it.
        ''' </summary>
        Private ReadOnly _reportHelper As ReportHelper
        Private ReadOnly _panel As Panel
        Private ReadOnly _pages As FlowLayoutPanel

        ''' <summary>The control that the tab's layout places in its cell.</summary>
        Public ReadOnly Property Control As Control
            Get
                Return _panel
            End Get
        End Property

        ''' <summary>
        ''' Every page is rendered to an image once, here in the constructor, so scrolling later
        ''' only moves finished pictures.
        ''' </summary>
        Public Sub New(reportHelper As ReportHelper)
            _reportHelper = reportHelper

            _panel = New Panel With {.Dock = DockStyle.Fill}
            ' TopDown with wrapping off stacks the pages in one column that scrolls; the gray
            ' background shows between the pages' margins.
            _pages = New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .BackColor = Color.Gray}

            Dim bar As New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden}
            bar.Items.Add(New ToolStripButton(If(_reportHelper.IsExcel, "Save as Excel", "Save as PDF"), Nothing, AddressOf Save_Click))
            bar.Items.Add(New ToolStripButton("Print", Nothing, AddressOf Print_Click))

            ' The pages are added before the bar, so the bar is docked first at the top and the
            ' pages fill what is left beneath it.
            _panel.Controls.Add(_pages)
            _panel.Controls.Add(bar)

            ' If any page fails to render, the pages panel and the pictures already added are
            ' taken out together and a message takes their place.
            Try
                For Each page In _reportHelper.Document.RenderPageImages()
                    _pages.Controls.Add(New PictureBox With {.Image = page, .SizeMode = PictureBoxSizeMode.AutoSize, .Margin = New Padding(10)})
                Next
            Catch ex As Exception
                _panel.Controls.Remove(_pages)
                _panel.Controls.Add(New Label With {.Dock = DockStyle.Fill, .Text = "The report could not be shown: " & ex.Message})
                ' Saving or printing a report that could not be shown is blocked, while the bar
                ' stays visible above the message.
                bar.Enabled = False
                bar.BringToFront()
            End Try
        End Sub

        Private Sub Save_Click(sender As Object, e As EventArgs)
            Using dialog As New SaveFileDialog()
                dialog.FileName = _reportHelper.FileName
                dialog.Filter = If(_reportHelper.IsExcel, "Excel workbook (*.xlsx)|*.xlsx", "PDF document (*.pdf)|*.pdf")
                ' Cancelling saves nothing; the dialog is owned by the form that holds the viewer.
                If dialog.ShowDialog(_panel.FindForm()) <> DialogResult.OK Then Return
                Try
                    ' A failed save is reported in a message box and the viewer stays open.
                    _reportHelper.Save(dialog.FileName)
                Catch ex As Exception
                    MessageBox.Show("The report could not be saved: " & ex.Message, "Save", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End Using
        End Sub

        Private Sub Print_Click(sender As Object, e As EventArgs)
            ' UseEXDialog shows the extended-style print dialog.
            Using dialog As New PrintDialog With {.UseEXDialog = True}
                If dialog.ShowDialog(_panel.FindForm()) <> DialogResult.OK Then Return
                Try
                    ' The report is printed with the printer and settings picked in the dialog.
                    _reportHelper.Print(dialog.PrinterSettings)
                Catch ex As Exception
                    MessageBox.Show("The report could not be printed: " & ex.Message, "Print", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End Using
        End Sub

    End Class

End Namespace
