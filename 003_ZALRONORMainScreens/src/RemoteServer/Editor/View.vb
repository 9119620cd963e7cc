' Lays out a remote server editor screen from RalnoRo layout objects, placing controls that the
' Configuration's Fields already hold. CreateScreen builds the outer screen: a fixed header
' section with title and subtitle labels, then a content section whose single cell holds the panel
' returned by GetMainPanel. GetMainPanel stacks eleven label/input rows in a fixed-width column,
' then a button section with a separator and the Cancel and Save buttons. Apart from the separator
' and one empty cell, no controls are created here, so the configuration's Fields must exist
' before CreateScreen is called.
Imports System.Windows.Forms
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace RemoteServer.Editor
    Public Class View
        ''' <summary>
        ''' Source of every placed control, set once in the constructor and read through Fields by
        ''' both layout methods.
        ''' </summary>
        Private ReadOnly _cfg As Configuration


        ''' <summary>
        ''' Stores the configuration without checking it, so a Nothing config only fails later, when
        ''' CreateScreen first reads _cfg.Fields.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Returns a new LayoutPanel each call, and calls GetMainPanel inside, so the whole form
        ''' layout is rebuilt every time; the same Fields controls are placed again rather than
        ''' copied.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' The header height of 88 holds two 32-pixel rows plus the column's 10-pixel top and
            ' bottom padding: 32 + 32 + 10 + 10 = 84, leaving 4 pixels spare; adding a header row
            ' means raising this height.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}
            }

            ' The header, content and screen panels take their Ids from RalnoRo's View
            ' constants, so code that looks panels up by Id can find them.
            sections(0).AddViewColumn(
                New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            })

            ' ViewRows indexes follow the order of AddViewRow calls, so ViewRows(0) here is the
            ' row just added; reordering or inserting AddViewRow calls shifts every later index in
            ' this method.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            })
            )

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            })
            )

            ' Unlike the header, this section gets no size type or height, so its sizing comes
            ' from ViewSection's defaults.
            sections.Add(New ViewSection())
            sections(1).AddViewColumn(
                New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
            })

            ' Builds the row with its cell list inline instead of AddViewRow followed by
            ' ViewCells.Add; the 5-pixel left and right padding insets the form panel from the
            ' screen edges.
            sections(1).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = GetMainPanel(),
                            .Padding = New Padding(5, 0, 5, 0)
                        }
                    }
                })

            ' Only the outer panel is a LayoutPanel and carries the SCREEN_PANEL Id.
            Return New LayoutPanel(sections) With {
                .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
            }
        End Function
        ''' <summary>
        ''' Builds the form body and button bar as a plain Panel, which CreateScreen places in the
        ''' content section.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            ' 455 is the exact sum of the rows below plus padding: ten 29-pixel rows give 290, the
            ' signature row adds 145, and the column's 10-pixel top and bottom padding add 20, so
            ' 290 + 145 + 20 = 455.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 455}
            }

            ' With 10-pixel padding on each side the 600-pixel column leaves 580 inside; under
            ' WinForms SizeType rules Percent cells share what Absolute cells leave, so each input
            ' after its 150-pixel label gets about 430 pixels.
            sections(0).AddViewColumn(
                New ViewColumn With {
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 600,
                    .Padding = New Padding(10, 10, 10, 10)
                })

            ' Every field row follows the same pattern: a 29-pixel row, a 150-pixel label cell,
            ' then a 100-percent input cell, each with 6 pixels of bottom padding, leaving about
            ' 23 pixels for the control; a new field needs its own AddViewRow, the next ViewRows
            ' index and 29 more pixels in the section height.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.AdminNameTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )
            ' The input cell is added after its label so it sits to the label's right within the
            ' row.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.AdminNameTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.ServerTypeIDComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.ServerTypeIDComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.ServerNameTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.ServerNameTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.UserNameTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.UserNameTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.DisplayNameTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.DisplayNameTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.LoginPasswordTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.LoginPasswordTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.PortTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.PortTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )

            ' This row holds a check box in the input cell, sized the same way as the text boxes
            ' around it.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.IsSecureCheckBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.IsSecureCheckBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.RootFolderTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.RootFolderTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.UNCFolderTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.UNCFolderTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )


            ' The signature row is 145 pixels rather than 29, giving its text box room for several
            ' lines; changing this value means changing the 455 section height to match.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 145})
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.EmailSignatureTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.EmailSignatureTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            )

            ' The button section's 55 pixels hold the 5-pixel separator row and the 40-pixel
            ' button row plus the column's 10-pixel bottom padding: 5 + 40 + 10 = 55.
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            sections(1).AddViewColumn(New ViewColumn() With {
                                      .Padding = New Padding(5, 0, 5, 10)
        }
            )
            ' A thin 5-pixel row holding only the separator control, which is created here rather
            ' than taken from the configuration.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
                (New ViewCell() With {
                      .Control = New RalnoRo.WinForms.Controls.Separators.Separator()
                  }
                )
            )

            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' This cell holds no control and sets no width; it is added first so the two buttons
            ' follow it in the row, and its size comes from ViewCell's defaults.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
                (New ViewCell())
            )
            ' Both buttons take 10 pixels of top padding, leaving about 30 of the 40-pixel row;
            ' the Cancel cell's extra 10-pixel right padding spaces it from Save.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.MainCancelButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 10, 10, 0)
            })
            )

            ' Save is added last, so it is the rightmost cell in the row, after Cancel.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
            (New ViewCell() With {
                .Control = _cfg.Fields.MainSaveButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 10, 0, 0)
            })
            )

            ' Returned without an Id, unlike the header, content and screen panels, so lookups by
            ' the RalnoRo View constants find it only through the content panel that holds it.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections)
        End Function

    End Class
End Namespace
