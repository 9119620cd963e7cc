' Builds the WinForms layout for a supplier contact-log editor screen as a tree of sections,
' columns, rows and cells, placing controls that the Configuration's Fields already hold.
' CreateScreen makes the outer screen: a fixed-height header with a title and subtitle, then a
' content section whose only cell holds the panel from GetMainPanel. GetMainPanel lays out a
' column of label/editor pairs, a wider notes column and a bottom button bar. Nothing here creates
' or wires the field controls; they are read from _cfg each time a layout is built, so Fields must
' hold them by then.
Imports ZALRONOR.Main.Constants
Imports RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls.Separators

Namespace ContactLog_Supplier.Editor
    Public Class View
        ''' <summary>
        ''' Source of every control placed in the layout; set once by the constructor and only read
        ''' afterwards.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Returns a fresh LayoutPanel on each call, and each call also builds a new main panel.
        ''' The same field controls are reused, so calling this twice places those controls into two
        ''' layouts.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            Dim layout As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88}
            }
            ' Header column colors come from the shared application settings, so this header
            ' follows the application's color scheme. The 10-pixel padding on all sides surrounds
            ' the two 32-pixel text rows.
            layout(0).AddViewColumn(New ViewColumn With {.Id = HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            ' Rows are reached by index right after being added, so ViewRows(0) and ViewRows(1)
            ' depend on the order of these AddViewRow calls.
            layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            layout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            layout(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' The content section has no height settings, unlike the 88-pixel header, so its
            ' height is left to the layout library's default for a section.
            layout.Add(New ViewSection())
            layout(1).AddViewColumn(New ViewColumn With {.Id = CONTENT_PANEL})
            ' The main panel is built here, not earlier, and becomes the only cell of the content
            ' row. Its 5-pixel left and right padding insets it from the screen edges.
            layout(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                }
            })

            ' SCREEN_PANEL, HEADER_PANEL and CONTENT_PANEL give the three levels identifiers that
            ' code elsewhere can use to find them.
            Return New LayoutPanel(layout) With {
                .Id = SCREEN_PANEL
            }
        End Function

        Private Function GetMainPanel() As Panels.Panel
            ' The 368-pixel section height fits the left column exactly: 12 rows of 29 pixels make
            ' 348, and the column's 10-pixel top and bottom padding add 20.
            Dim layout As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 368}
            }
            ' Left column, 400 pixels wide. Each form row puts a 110-pixel label beside an editor
            ' set to 100 percent, and the editor takes the remaining width. The 6-pixel bottom
            ' padding separates the rows.
            layout(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(10, 10, 10, 10)})

            ' Each ViewRows(n) below must match the order of the AddViewRow calls. To insert a
            ' row, every later index has to be renumbered, and the 368 and 348 heights must grow
            ' by 29 per row.
            layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SupplierNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SupplierNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddedDateTimeDateTimePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddedDateTimeDateTimePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddedByUIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddedByUIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ContactIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ContactIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SubjectTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SubjectTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row 5 holds a cell with no control. It is an empty 29-pixel gap between the contact
            ' fields and the action fields.
            layout(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ActionDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ActionDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ActionByUIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ActionByUIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ActionPriorityIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ActionPriorityIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row 9 is a second empty gap. It separates the action fields from the completion
            ' fields.
            layout(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' This is the only form row with three cells. The picker's 100 percent width shares
            ' the row with the 110-pixel label and the 50-pixel complete button. The button's
            ' 6-pixel left padding keeps it apart from the picker.
            layout(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompletedDateTimeDateTimePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompletedDateTimeDateTimePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_CompleteContactLogButton, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(6, 0, 0, 6)})

            layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompletedByUIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompletedByUIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Right column, 600 pixels wide, so the two columns together take 1000 pixels. It has
            ' the same 10-pixel padding as the left column.
            layout(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
            ' A single 348-pixel row matches the left column's twelve 29-pixel rows, so the notes
            ' box ends level with the last form row. The notes label is only 60 pixels wide,
            ' against 110 on the left.
            layout(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 348})
            layout(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 60, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Button bar section: the 5-pixel separator row and the 40-pixel button row make 45,
            ' and the column's 10-pixel bottom padding brings it to 55.
            layout.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            layout(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
            layout(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            layout(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})
            layout(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' This first cell has no control and no width settings. It sits ahead of the three
            ' fixed 100-pixel buttons in the row.
            layout(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            ' Delete and Cancel each carry 10 pixels of right padding as a gap before the next
            ' button. Save is last and has none. All three have 10 pixels of top padding below the
            ' separator.
            layout(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            layout(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            layout(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            ' The returned Panel goes back to CreateScreen, which places it inside the content
            ' section.
            Return New Panels.Panel(layout)
        End Function

    End Class
End Namespace
