' Builds the layout of an error log editor screen as nested sections, columns, rows and cells, and
' takes nearly every control from the Fields of the Configuration given to the constructor.
' CreateScreen stacks a fixed-height coloured header, holding a title and a subtitle, above a
' content section. That content section's only cell holds the panel returned by GetMainPanel.
' GetMainPanel lays out ten label/control rows in a 600-wide column, followed by a footer with a
' separator and a cancel button. Both methods read _cfg at call time, so the configuration must be
' set before CreateScreen runs.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls.Separators

Namespace ErrorLog.Editor
    Public Class View

        'Constructors

        Public Sub New(ByVal config As Configuration)
            MyBase.New
            ' Passing Nothing is accepted here, but CreateScreen would then fail at its first read
            ' of _cfg.Fields.
            _cfg = config
        End Sub

        'Methods

        Public Function CreateScreen() As LayoutPanel


            ' Later lines find sections, columns and rows by position, so sections(0) and
            ' ViewRows(1) depend on the order of the Add calls; inserting or reordering an Add
            ' call shifts which element each following line changes.
            Dim sections As New List(Of ViewSection)()

            ' The 88 height fits the header's content: two 32-high rows plus 10 padding top and
            ' bottom give 32 + 32 + 10 + 10 = 84, leaving 4 to spare.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88})
            sections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL _
                , .BackColor = MAINFORMSV.ApplicationColor _
                , .ForeColor = MAINFORMSV.ForeColor _
                , .Padding = New Padding(10, 10, 10, 10)})
            ' The title and subtitle rows each get one cell at 100 percent width, so each label
            ' spans the header's padded width.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel _
                , .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel _
                , .WidthSizeType = SizeType.Percent, .Width = 100})

            ' Unlike the header, this section sets no height or size type, so its sizing is left
            ' to ViewSection's own settings.
            sections.Add(New ViewSection())
            sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' GetMainPanel runs on every CreateScreen call and builds a new inner panel, but it
            ' places the same control instances from _cfg.Fields each time.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell)({New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}})})

            Return (New LayoutPanel(sections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL})

        End Function

        Private Function GetMainPanel() As Panel

            Dim sections As New List(Of ViewSection)()

            ' The 542 height is the column's content: eight 29-high rows (232) plus two 145-high
            ' rows (290) give 522, and the column's 10 top and 10 bottom padding bring it to 542.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 542})
            ' A fixed width of 600 keeps the form column the same size however wide the content
            ' section is; the padding leaves 580 for the label and control cells.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})


            ' Every form row follows the same pattern: a label cell fixed at 150 wide and a
            ' control cell at 100 percent, each with 6 bottom padding as the gap between rows. The
            ' index in ViewRows(n) must match how many rows were added before it.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ErrorDateTimeTextBox_Label _
                , .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ErrorDateTimeTextBox _
                , .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FullVersionNoTextBox_Label _
                , .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FullVersionNoTextBox _
                , .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FullUserNameTextBox_Label _
                , .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FullUserNameTextBox _
                , .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ErrorNoTextBox_Label _
                , .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ErrorNoTextBox _
                , .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ErrorTypeNameTextBox_Label _
                , .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ErrorTypeNameTextBox _
                , .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EventNameTextBox_Label _
                , .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EventNameTextBox _
                , .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The error text and parameter text rows are 145 high instead of 29, which gives their
            ' controls room for several lines; changing these heights also changes the 542 total
            ' above.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 145})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ErrorTextTextBox_Label _
                , .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ErrorTextTextBox _
                , .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 145})
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ParameterTextTextBox_Label _
                , .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ParameterTextTextBox _
                , .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExecutionTimeTextBox_Label _
                , .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExecutionTimeTextBox _
                , .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' This is the tenth and last form row (index 9); a new row would take index 10 and
            ' would need the section height raised by its height.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsErrorCheckBox_Label _
                , .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsErrorCheckBox _
                , .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})



            ' The footer height is 5 (separator row) + 40 (button row) + 10 (column bottom
            ' padding) = 55.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})

            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            ' The separator sits in its own 5-high row, which draws a line between the form fields
            ' and the button.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separator()})

            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' This cell has no control, so the cancel button goes into the row's second cell.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())

            ' The 10 top padding sets the button down inside its 40-high row, below the separator.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton _
                , .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            Return New Panel(sections, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' The field is set only in the constructor and read by both layout methods.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

    End Class
End Namespace
