' Builds the contact-log editor screen as a tree of layout sections, columns, rows and cells from
' the RalnoRo layout library, and places the controls held in the configuration's Fields object
' into those cells. CreateScreen makes the outer screen: a fixed-height header with a title and
' subtitle, and a content section whose single cell holds the panel that GetMainPanel builds.
' GetMainPanel lays out a two-column form, with the field editors on the left and the notes box on
' the right, followed by a footer with a separator and delete, cancel and save buttons. The footer
' separator is the only control this class creates; every other control comes from the
' configuration.
Imports System.Windows.Forms
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Imports RalnoRo.WinForms.Constants

Namespace ContactLog_Client.Editor
    Public Class View

        ''' <summary>
        ''' Set once in the constructor and read by both layout methods; its Fields object supplies
        ''' every control these methods place.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The config is stored without a check, so a Nothing config only fails later, when
        ''' CreateScreen first reads _cfg.Fields.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Section 0 is the header and section 1 is the content, and the later sections(n) lookups
        ''' depend on that order of appending. Each call builds a new layout tree and calls
        ''' GetMainPanel again, but it places the same configured control instances.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' The header is 88 pixels high. Two 32-pixel rows take 64 of that, and the header
            ' column adds 10 pixels of padding at the top and bottom, for 84 pixels used.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 88
            }}

            ' header section
            sections(0).AddViewColumn(New ViewColumn With {
                                      .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                            .BackColor = MAINFORMSV.ApplicationColor,
                            .ForeColor = MAINFORMSV.ForeColor,
                            .Padding = New Padding(10, 10, 10, 10)
                            })

            ' AddViewRow appends, so this first row is what ViewRows(0) refers to below.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 32
                  })

            ' A 100 percent width lets the title label take the whole header row.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.HeaderPanelTitleLabel,
                 .WidthSizeType = SizeType.Percent,
                 .Width = 100
                 })

            ' This second appended row becomes ViewRows(1) and holds the subtitle.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 32
                  })

            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                 .WidthSizeType = SizeType.Percent,
                 .Width = 100
                 })

            ' content section
            sections.Add(New ViewSection)

            ' Unlike the header, the content section gets no height settings here, so its size
            ' comes from the ViewSection defaults.
            sections(1).AddViewColumn(New ViewColumn With {
                                    .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                                      })

            ' The row and its cell are built inline through the ViewCells initializer instead of
            ' being added afterwards. This is where GetMainPanel runs, so the main form panel is
            ' built as part of CreateScreen.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = GetMainPanel(),
                        .Padding = New Padding(5, 0, 5, 0)
                    }
                }
            })

            ' The screen, header and content panels each get an Id from the library's View
            ' constants.
            Return New LayoutPanel(sections) With {
                .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
                                    }
        End Function

        ''' <summary>
        ''' Returns a plain Panel, not a LayoutPanel, and gives it no Id. Its first section is 368
        ''' pixels high: twelve 29-pixel rows in the left column add up to 348, and the column's
        ''' 10-pixel top and bottom padding brings that to 368.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim sections = New List(Of ViewSection) From {
                New ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                                  .Height = 368
                                     }}

            ' The left field column is a fixed 400 pixels wide. Every label cell in it is 110
            ' pixels wide and every input is 100 percent, so the inputs start at the same x
            ' position in every row.
            sections(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = SizeType.Absolute,
                                  .Width = 400,
                .Padding = New Padding(10, 10, 10, 10)
                })


            ' Each ViewRows(n) index below matches the count of AddViewRow calls made before it.
            ' Inserting or removing a row means renumbering every index after it, or a cell will
            ' land in the wrong row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 29
                  })

            ' The 6-pixel bottom padding on both cells of each row keeps the controls from
            ' touching the next 29-pixel row.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.ClientNameTextBox_Label,
                 .WidthSizeType = SizeType.Absolute,
                 .Width = 110,
                 .Padding = New Padding(0, 0, 0, 6)
                 })

            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.ClientNameTextBox,
                 .WidthSizeType = SizeType.Percent,
                 .Width = 100,
                 .Padding = New Padding(0, 0, 0, 6)
                 })

            ' Row 1 holds the added date and time picker.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 29
                  })

            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.AddedDateTimeDateTimePicker_Label,
                 .WidthSizeType = SizeType.Absolute,
                 .Width = 110,
                 .Padding = New Padding(0, 0, 0, 6)
                 })

            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.AddedDateTimeDateTimePicker,
                 .WidthSizeType = SizeType.Percent,
                 .Width = 100,
                 .Padding = New Padding(0, 0, 0, 6)
                 })

            ' Row 2 holds the added-by combo box.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 29
                  })

            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.AddedByUIDComboBox_Label,
                 .WidthSizeType = SizeType.Absolute,
                 .Width = 110,
                 .Padding = New Padding(0, 0, 0, 6)
                 })

            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.AddedByUIDComboBox,
                 .WidthSizeType = SizeType.Percent,
                 .Width = 100,
                 .Padding = New Padding(0, 0, 0, 6)
                 })

            ' Row 3 holds the contact combo box.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 29
                  })

            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.ContactIDComboBox_Label,
                 .WidthSizeType = SizeType.Absolute,
                 .Width = 110,
                 .Padding = New Padding(0, 0, 0, 6)
                 })

            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.ContactIDComboBox,
                 .WidthSizeType = SizeType.Percent,
                 .Width = 100,
                 .Padding = New Padding(0, 0, 0, 6)
                 })

            ' Row 4 holds the subject text box.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 29
                  })

            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.SubjectTextBox_Label,
                 .WidthSizeType = SizeType.Absolute,
                 .Width = 110,
                 .Padding = New Padding(0, 0, 0, 6)
                 })

            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.SubjectTextBox,
                 .WidthSizeType = SizeType.Percent,
                 .Width = 100,
                 .Padding = New Padding(0, 0, 0, 6)
                 })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 29
                  })

            ' This cell has no Control, so row 5 is a blank 29-pixel gap between the subject row
            ' and the action fields.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
                 .WidthSizeType = SizeType.Percent,
                 .Width = 100
                 })

            ' Rows 6 to 8 hold the action group: the action date, who acts on it, and the
            ' priority.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
                })

            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.ActionDateDatePicker_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 110,
                .Padding = New Padding(0, 0, 0, 6)
                            })

            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.ActionDateDatePicker,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 29
                  })

            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.ActionByUIDComboBox_Label,
                 .WidthSizeType = SizeType.Absolute,
                 .Width = 110,
                 .Padding = New Padding(0, 0, 0, 6)
                 })

            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.ActionByUIDComboBox,
                 .WidthSizeType = SizeType.Percent,
                 .Width = 100,
                 .Padding = New Padding(0, 0, 0, 6)
                 })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 29
                  })

            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.ActionPriorityIDComboBox_Label,
                 .WidthSizeType = SizeType.Absolute,
                 .Width = 110,
                 .Padding = New Padding(0, 0, 0, 6)
                 })

            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.ActionPriorityIDComboBox,
                 .WidthSizeType = SizeType.Percent,
                 .Width = 100,
                 .Padding = New Padding(0, 0, 0, 6)
                 })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 29
                  })

            ' A second blank spacer row, row 9, separates the action group from the completion
            ' fields.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
                 .WidthSizeType = SizeType.Percent,
                 .Width = 100
                 })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 29
                  })

            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.CompletedDateTimeDateTimePicker_Label,
                 .WidthSizeType = SizeType.Absolute,
                 .Width = 110,
                 .Padding = New Padding(0, 0, 0, 6)
                 })

            ' Row 10 is the only field row with three cells: the label, the picker, and a 50-pixel
            ' complete button after it.
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.CompletedDateTimeDateTimePicker,
                 .WidthSizeType = SizeType.Percent,
                 .Width = 100,
                 .Padding = New Padding(0, 0, 0, 6)
                 })

            ' The 6-pixel left padding keeps the button apart from the picker, and the bottom
            ' padding of 6 matches the other cells in the row.
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.Main_CompleteContactLogButton,
                 .WidthSizeType = SizeType.Absolute,
                 .Width = 50,
                 .Padding = New Padding(6, 0, 0, 6)
                 })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 29
                  })

            ' Row 11 is the last of the twelve rows in this column.
            sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.CompletedByUIDComboBox_Label,
                 .WidthSizeType = SizeType.Absolute,
                 .Width = 110,
                 .Padding = New Padding(0, 0, 0, 6)
                 })

            sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.CompletedByUIDComboBox,
                 .WidthSizeType = SizeType.Percent,
                 .Width = 100,
                 .Padding = New Padding(0, 0, 0, 6)
                 })

            ' The second column is 600 pixels wide and is appended after the first one is filled,
            ' so it becomes ViewColumns(1).
            sections(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = SizeType.Absolute,
                .Width = 600,
                .Padding = New Padding(10, 10, 10, 10)
                })

            ' Its single 348-pixel row matches the total of the twelve 29-pixel rows in the left
            ' column, so the notes box spans the full height of the field list.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 348
                  })

            ' The notes label is 60 pixels wide instead of 110, because it does not need to line
            ' up with the labels in the left column.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.NotesTextBox_Label,
                 .WidthSizeType = SizeType.Absolute,
                 .Width = 60,
                 .Padding = New Padding(0, 0, 0, 6)
                 })

            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.NotesTextBox,
                 .WidthSizeType = SizeType.Percent,
                 .Width = 100,
                 .Padding = New Padding(0, 0, 0, 6)
                 })

            ' footer section
            sections.Add(New ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                         .Height = 55
                         })

            ' The footer is sections(1) of this method's own list; it is not the content section
            ' from CreateScreen. Its two rows, 5 and 40 pixels high, plus the column's 10-pixel
            ' bottom padding, add up to the section's 55 pixels.
            sections(1).AddViewColumn(New ViewColumn With {
                .Padding = New Padding(5, 0, 5, 10)
            })

            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 5
                    })

            ' The separator is created here rather than taken from the configuration, so each call
            ' to GetMainPanel makes a new one.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = New RalnoRo.WinForms.Controls.Separators.Separator
            })

            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                         .Height = 40
            })

            ' This leading empty cell has no size settings and is placed ahead of the three
            ' 100-pixel buttons, so the buttons sit after it in the row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
            ' The 10-pixel top padding drops the buttons below the separator row. The 10-pixel
            ' right padding spaces out the delete and cancel buttons.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.MainDeleteButton,
                     .WidthSizeType = SizeType.Absolute,
                     .Width = 100,
                     .Padding = New Padding(0, 10, 10, 0)
                 })

            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.MainCancelButton,
                     .WidthSizeType = SizeType.Absolute,
                     .Width = 100,
                     .Padding = New Padding(0, 10, 10, 0)
                 })

            ' Save is the last cell and has no right padding, so the only margin it keeps is the
            ' column's 5-pixel right padding.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.MainSaveButton,
                     .WidthSizeType = SizeType.Absolute,
                     .Width = 100,
                     .Padding = New Padding(0, 10, 0, 0)
                 })

            ' The sections list becomes the panel that CreateScreen places in its content cell.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections)
        End Function
    End Class
End Namespace
