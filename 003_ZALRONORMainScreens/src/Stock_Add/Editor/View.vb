' Builds the editor screen as nested sections, columns, rows and cells from controls held in the
' Configuration given to the constructor. CreateScreen makes a fixed-height header with a title
' and subtitle, then a content section whose only cell holds the panel from GetMainPanel.
' GetMainPanel lays out five label and input rows, followed by a footer with a separator and the
' Cancel and Save buttons. Controls are read from _cfg.Fields at build time, so they must exist
' before CreateScreen is called.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace Stock_Add.Editor
    Public Class View

        ''' <summary>
        ''' Set once in the constructor. Every label, input and button placed on the screen comes
        ''' from its Fields; this class never creates those controls itself.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)

            _cfg = config

        End Sub

        ''' <summary>
        ''' Returns a new LayoutPanel on each call. The 88-pixel header section holds two 32-pixel
        ''' rows (64) inside a column padded 10 on every side, 84 in all, leaving 4 pixels spare.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            Dim sections As New List(Of ViewSection) From {
                New ViewSection With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 88
                }
            }
            ' Only the header column sets BackColor and ForeColor, read from MAINFORMSV when
            ' CreateScreen runs; the content column keeps its defaults.
            sections(0).AddViewColumn(New ViewColumn With {
                                      .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                      .BackColor = MAINFORMSV.ApplicationColor,
                                      .ForeColor = MAINFORMSV.ForeColor,
                                      .Padding = New Padding(10, 10, 10, 10)
                                     })
            ' Rows are addressed by the index they were added at, so ViewRows(0) is the title row
            ' and ViewRows(1) the subtitle row. Inserting a row earlier would shift these indexes
            ' and put the labels in the wrong rows.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 32
                                                 })
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100
                                                                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 32
                                                 })
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100
                                                                })


            ' No height settings are given here, so this section keeps ViewSection's default
            ' sizing, unlike the fixed 88-pixel header.
            sections.Add(New ViewSection)
            sections(1).AddViewColumn(New ViewColumn With {
                                      .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                                     })
            ' Because this cell calls GetMainPanel directly, the form body panel is rebuilt each
            ' time CreateScreen runs rather than reused.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                    .ViewCells = New List(Of ViewCell) From {
                            New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                    }
                })

            Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Section 0 is fixed at 165 pixels, which matches its five 29-pixel rows (145) plus 10 top
        ''' and 10 bottom column padding. Section 1 is fixed at 55, which matches a 5-pixel
        ''' separator row and a 40-pixel button row plus its column's 10-pixel bottom padding.
        ''' Adding or removing a row means changing the section height to match, or the rows no
        ''' longer fit.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            Dim sections As New List(Of ViewSection) From {
            New ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 165
            }
        }
            ' The column is a fixed 600 pixels wide. In every row below, a 150-pixel Absolute
            ' label cell is paired with an input cell set to 100 Percent, and under the WinForms
            ' SizeType rules a Percent cell shares the width left after Absolute cells.
            sections(0).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = SizeType.Absolute,
                                      .Width = 600,
                                      .Padding = New Padding(10, 10, 10, 10)
                                     })

            ' Rows follow the order product type, product, location, stock location, quantity.
            ' Each is reached by its index, so reordering means changing both the AddViewRow order
            ' and the ViewRows index. Every cell's 6-pixel bottom padding keeps a gap between
            ' neighbouring rows.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                                 })
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ProductTypeIDComboBox_Label,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 150,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                })
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ProductTypeIDComboBox,
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                                 })
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ProductIDComboBox_Label,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 150,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                })
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ProductIDComboBox,
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                                 })
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.LocationIDComboBox_Label,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 150,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                })
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.LocationIDComboBox,
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                                 })
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
                                .Control = _cfg.Fields.StockLocationIDComboBox_Label,
                                .WidthSizeType = SizeType.Absolute,
                                .Width = 150,
                                 .Padding = New Padding(0, 0, 0, 6)
                                })
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
                                .Control = _cfg.Fields.StockLocationIDComboBox,
                                .WidthSizeType = SizeType.Percent,
                                .Width = 100,
                                 .Padding = New Padding(0, 0, 0, 6)
                                })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                                 })
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
                                .Control = _cfg.Fields.StockQtyTextBox_Label,
                                .WidthSizeType = SizeType.Absolute,
                                .Width = 150,
                                 .Padding = New Padding(0, 0, 0, 6)
                                })
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
                                .Control = _cfg.Fields.StockQtyTextBox,
                                .WidthSizeType = SizeType.Percent,
                                .Width = 100,
                                 .Padding = New Padding(0, 0, 0, 6)
                                })

            ' The footer is a second fixed section with its own column. Its padding of 5 left, 5
            ' right and 10 bottom, with none on top, keeps the separator directly under the form
            ' rows.
            sections.Add(New ViewSection With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 55
                                                   })
            sections(1).AddViewColumn(New ViewColumn With {
                                      .Padding = New Padding(5, 0, 5, 10)
                                     })

            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 5
                                                 })
            ' The separator is created here rather than taken from _cfg.Fields, so each built
            ' panel gets its own instance.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = New RalnoRo.WinForms.Controls.Separators.Separator
                                                                })

            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 40
                                                 })
            ' This first cell has no control and no size settings. The two fixed 100-pixel button
            ' cells follow it, placing Cancel and Save after the blank space at the end of the
            ' row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
            ' Cancel gets 10 pixels of right padding and Save none, which spaces the two buttons
            ' apart. Both have 10 pixels of top padding inside the 40-pixel row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.MainCancelButton,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 10, 10, 0)
                                                                })
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.MainSaveButton,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 10, 0, 0)
                                                                })

            ' Assigning to the function name sets the return value, so this behaves like Return
            ' New Panel(sections) at the end of the method.
            GetMainPanel = New Panel(sections)

        End Function

    End Class
End Namespace
