' Builds the About screen's layout as nested sections, columns, rows and cells, then wraps it in a
' LayoutPanel. CreateScreen makes an 88-pixel header with title and subtitle rows. Its content
' section holds one cell containing the panel that GetMainPanel builds. That panel puts a logo
' column beside a column of label and value rows, then a footer with a separator and a Cancel
' button. Apart from the separator, every control comes from the Configuration given to the
' constructor; this class only positions those controls, reading them when the layout is built.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls.Separators

Namespace About.Editor
    Public Class View
#Region "Construction"
        ''' <summary>
        ''' Supplies every placed control except the separator; it is read on each CreateScreen
        ''' call, not copied at construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region
        ''' <summary>
        ''' Builds a new section list on each call. The header height of 88 fits two 32-pixel rows
        ''' plus 10 pixels of top and bottom padding (32+32+10+10=84), leaving 4 pixels spare.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            'Header
            Dim screenSections = New List(Of ViewSection)
            screenSections.Add(New ViewSection() With {
                                    .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 88})

            ' The header column carries the HEADER_PANEL id and takes its back and fore colours
            ' from MAINFORMSV.
            screenSections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                                 .BackColor = MAINFORMSV.ApplicationColor,
                                                 .ForeColor = MAINFORMSV.ForeColor,
                                                 .Padding = New Padding(10, 10, 10, 10)})

            ' Rows are reached by index in the order they were added, so ViewRows(0) is this title
            ' row and ViewRows(1) the subtitle row; inserting a row earlier shifts every later
            ' index.
            screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})

            screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                             .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                                             .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            screenSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                             .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                                             .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

            'Main content 
            screenSections.Add(New ViewSection())

            ' Unlike the header, this section sets no size type or height, so its size is left to
            ' the ViewSection defaults.
            screenSections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' This row is built with a collection initializer rather than AddViewRow. GetMainPanel
            ' runs here, so the inner panel is rebuilt on every CreateScreen call.
            screenSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
                                                                                      New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

            ' The header and content sections become the screen panel tagged with the SCREEN_PANEL
            ' id.
            Return New LayoutPanel(screenSections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Returns a Panel with two sections: a 230-pixel block with the logo and details side by
        ''' side, and a 55-pixel footer holding the separator and the Cancel button.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            Dim mainPanelContentSections = New List(Of ViewSection)
            ' Height 230 matches the details column: six 29-pixel rows plus one 36-pixel row give
            ' 210, and 10 pixels of top and bottom padding bring it to 230.
            mainPanelContentSections.Add(New ViewSection() With {
                                         .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 230})

            ' The logo column is fixed at 170 pixels and the details column at 300, so the block
            ' is 470 pixels wide in all.
            mainPanelContentSections(0).AddViewColumn(New ViewColumn() With
                {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(10, 10, 10, 10)})

            'Logo
            mainPanelContentSections(0).ViewColumns(0).AddViewRow(New ViewRow() With
                {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 100})
            ' Every cell in this block has 6 pixels of bottom padding, which spaces the stacked
            ' rows apart.
            mainPanelContentSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With
                {.Control = _cfg.Fields.LogoPictureBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Details
            mainPanelContentSections(0).AddViewColumn(New ViewColumn() With
                {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300, .Padding = New Padding(10, 10, 10, 10)})

            ' Each details row pairs a 110-pixel label with a 100-percent value cell. That cell
            ' shares the space left in the 300-pixel column after 20 pixels of padding and the
            ' label: 300-20-110=170.
            mainPanelContentSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            mainPanelContentSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AppVersionTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            mainPanelContentSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AppVersionTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            mainPanelContentSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            mainPanelContentSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DLLVersionTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            mainPanelContentSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DLLVersionTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            mainPanelContentSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            mainPanelContentSections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DatabaseNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            mainPanelContentSections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DatabaseNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            mainPanelContentSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            mainPanelContentSections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ServerNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            mainPanelContentSections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ServerNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            mainPanelContentSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            mainPanelContentSections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EmailingTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            mainPanelContentSections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EmailingTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            mainPanelContentSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Rows 5 and 6 hold a single full-width label with no paired value cell.
            mainPanelContentSections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LogoPictureBox_Label, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            mainPanelContentSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 36})
            ' The last row is 36 pixels rather than 29, and it is counted in the 230-pixel section
            ' height.
            mainPanelContentSections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.RalnoRoLtd_Label, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            'Add separator
            mainPanelContentSections.Add(New ViewSection() With {
                                         .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 55})
            ' The footer height of 55 is the 5-pixel separator row plus the 40-pixel button row
            ' plus 10 pixels of bottom padding.
            mainPanelContentSections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})

            mainPanelContentSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 5})
            ' The separator is created fresh on each call instead of coming from the
            ' configuration.
            mainPanelContentSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separator})

            'action panel buttons
            mainPanelContentSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 40})
            ' This empty cell has no control and no width, and it comes before the Cancel button,
            ' so the button is placed to its right.
            mainPanelContentSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())

            ' Top padding of 10 lowers the button inside its 40-pixel row, below the separator.
            mainPanelContentSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            ' The two sections become the panel that CreateScreen places in its content cell.
            Return New Panel(mainPanelContentSections, Nothing, Nothing)
        End Function
    End Class
End Namespace
