Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace StockAllocation_Transfer.Editor

    ''' <summary>
    ''' Lays out the controls held in Configuration.Fields: the header, the field rows and the
    ''' Close and Save buttons.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Builds the stock transfer editor's layout from controls already held in
        ''' Configuration.Fields. CreateScreen makes the 88-pixel header, loops over the title and
        ''' subtitle labels to add their rows, and then places the result of GetMainPanel in the
        ''' content section. GetMainPanel calls AddFieldRow once per field, so each row and its two
        ''' cells are built in a single initializer instead of being indexed after insertion. _cfg
        ''' is the only state; it is set once and read on every build.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The constructor only keeps the configuration; no control is created or placed until
        ''' CreateScreen runs.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Builds the header section and then the content section.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' The header section is fixed at 88 pixels.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88}
            }
            sections(0).AddViewColumn(New ViewColumn With {
                                      .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                      .BackColor = MAINFORMSV.ApplicationColor,
                                      .ForeColor = MAINFORMSV.ForeColor,
                                      .Padding = New Padding(10, 10, 10, 10)
                                     })
            ' The array is built from the current property values, so the title lands in row 0 and
            ' the subtitle in row 1; HeaderPanelUserInfoLabel is not placed.
            For Each headerLabel In {_cfg.Fields.HeaderPanelTitleLabel, _cfg.Fields.HeaderPanelSubTitleLabel}
                sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 32,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = headerLabel, .WidthSizeType = SizeType.Percent, .Width = 100}
                    }
                })
            Next

            ' The content section has no size settings, unlike the fixed-height header.
            sections.Add(New ViewSection)
            sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' GetMainPanel runs here, once per CreateScreen call, so each screen build gets new
            ' separator controls.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                }
            })

            Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' The field section (purchase order line, from job, to job and quantity rows), then a
        ''' separator and the buttons.
        ''' </summary>
        Private Function GetMainPanel() As Panel

            ' 136 = four 29-pixel rows + 20 column padding.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 136}
            }
            ' The 10-pixel padding on every side supplies the 20 vertical pixels counted in the
            ' 136 total.
            sections(0).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = SizeType.Absolute,
                                      .Width = 600,
                                      .Padding = New Padding(10, 10, 10, 10)
                                     })
            ' The call order fixes the rows from top to bottom; every row is 29 high, so changing
            ' a height or adding a row also means changing the 136 section height.
            With _cfg.Fields
                AddFieldRow(sections(0), .PurchaseOrderLineNoTextTextBox_Label, .PurchaseOrderLineNoTextTextBox, 29)
                AddFieldRow(sections(0), .JobFullNameTextBox_Label, .JobFullNameTextBox, 29)
                AddFieldRow(sections(0), .ToJobIDComboBox_Label, .ToJobIDComboBox, 29)
                AddFieldRow(sections(0), .ItemQtyTextBox_Label, .ItemQtyTextBox, 29)
            End With

            ' 55 = separator row 5 + button row 40 + the column's 10 bottom padding.
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            ' This column's 10-pixel bottom padding is part of the 55 total.
            sections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = New RalnoRo.WinForms.Controls.Separators.Separator
                                                                })
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty cell first pushes Close and Save to the right.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
            ' Cancel's 10-pixel right padding makes the gap between it and Save; each button is
            ' 100 pixels wide.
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

            ' Returns a plain Panel, which CreateScreen wraps in a cell with 5-pixel side padding.
            Return New Panel(sections)

        End Function

        ''' <summary>
        ''' Adds one row: a 150-pixel label cell and the input filling the rest, 6 pixels short of
        ''' the row's bottom edge.
        ''' </summary>
        Private Sub AddFieldRow(section As ViewSection, label As Control, input As Control, height As Integer)
            ' Always writes to ViewColumns(0), so the section must already have a column; the
            ' label width here is 150 pixels, and height comes from the caller (29 for every
            ' current call).
            section.ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = height,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)},
                    New ViewCell With {.Control = input, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}
                }
            })
        End Sub

    End Class

End Namespace
