Namespace DBUserRoleSecurity.Editor

    ''' <summary>
    ''' Builds the editor layout: a coloured header with title and subtitle, then the content area
    ''' with the fields and the button row.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Holds the configuration whose Fields supply every label, text box, combo box and button
        ''' placed here. The View itself creates only the separator and the layout objects.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Nothing is checked here. A config whose Fields cannot be read fails only later, when
        ''' CreateScreen or GetMainPanel first reads _cfg.Fields.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Builds the screen as two stacked sections: the fixed 88-pixel header with title and
        ''' subtitle, then the content area. The content area's single cell holds the panel from
        ''' GetMainPanel, which is called again on every call. The result carries the SCREEN_PANEL
        ''' Id.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            ' Header height 88 = two 32-pixel rows (64) plus 10 top and 10 bottom padding (20),
            ' leaving 4 spare.
            Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New RalnoRo.WinForms.Layout.Views.ViewSection With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 88
                }
            }

            ' Screen code finds panels by these Ids. For example, the list screen looks up
            ' CONTENT_PANEL with FindPanelById, so the Ids must stay unchanged.
            viewSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            })

            ' Rows are reached by position, so this first AddViewRow becomes ViewRows(0). Adding a
            ' row before it would shift the index the next line uses.
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
            })
            ' The title is the only cell in row 0 and is set to 100 percent, so it spans the full
            ' header width.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            })

            ' The second row, index 1, holds the subtitle. Together with row 0 it makes up the 64
            ' in the header height.
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
            })
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            })

            ' No height is given, so this section takes whatever height the header leaves.
            viewSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())
            ' Only this column gets an Id. Unlike the header, neither this section nor its column
            ' is given a size.
            viewSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
            })
            ' One row with one cell. The 5-pixel left and right padding insets the main panel from
            ' the screen edges, and the row and cell are given no size settings.
            viewSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {
                            .Control = GetMainPanel(),
                            .Padding = New Padding(5, 0, 5, 0)
                        }
                    }
            })

            ' The sections are passed in list order, header first, then content.
            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(viewSections) With {
               .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
            }

        End Function

        ''' <summary>
        ''' Field block plus button row for the editor.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            '
            'Screen Object Views
            '
            Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New RalnoRo.WinForms.Layout.Views.ViewSection With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 107
                }
            }

            ' In a 400-wide column with 10 padding on each side, a 150 label leaves 230 for the
            ' field.
            viewSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                .WidthSizeType = SizeType.Absolute,
                .Width = 400,
                .Padding = New Padding(10, 10, 10, 10)
            })

            ' The fields section height of 107 is three 29-pixel rows (87) plus the column's 10
            ' top and 10 bottom padding (20). Each row added or removed here means changing that
            ' 107 by 29.
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            ' The bottom padding of 6 leaves 23 of the 29-pixel row for the control.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.UserRoleNameTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' At 100 percent this field takes what the row leaves after the 150-pixel label, which
            ' is the 230 pixels worked out above.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.UserRoleNameTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            ' Row index 1 holds the security group name. Each field row repeats the same pattern:
            ' a 150-pixel absolute label, then a 100 percent field.
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            ' The label and the field in a row share the same bottom padding, so both get the same
            ' 23-pixel height.
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.SecurityGroupNameTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.SecurityGroupNameTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            ' This is the third and last field row, index 2. Its 29 pixels are the last ones
            ' counted in the section height of 107.
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.PermissionTypeIDComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The permission type is picked from a combo box rather than typed, but it follows the
            ' same width and padding rules as the text boxes above.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.PermissionTypeIDComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '
            'Main Panel Button row
            '
            viewSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {
              .HeightSizeType = SizeType.Absolute,
              .Height = 55
            })

            ' Height 55 = separator row 5 + button row 40 + bottom padding 10.
            viewSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                .Padding = New Padding(5, 0, 5, 10)
            })


            ' Row index 0 of the button section is a 5-pixel strip that holds the separator.
            viewSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 5
            })
            ' The separator is the only control created here rather than taken from the
            ' configuration. Its cell is given no width or padding.
            viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = New RalnoRo.WinForms.Controls.Separators.Separator
            })

            ' Row index 1 is the 40-pixel button row, the largest part of the 55-pixel section.
            viewSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 40
            })
            ' An empty cell comes before the buttons, so Cancel and Save take the later cells of
            ' the row.
            viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)
            ' Top padding of 10 leaves 30 of the 40 pixels for the button. The right padding of 10
            ' puts a gap between Cancel and Save, and Save has no right padding of its own.
            viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.MainCancelButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 10, 10, 0)
            })
            ' Save comes last in the row, after Cancel.
            viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.MainSaveButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 10, 0, 0)
            })

            ' Returns a plain Panel with no Id, unlike the LayoutPanel from CreateScreen.
            ' CreateScreen places it inside the CONTENT_PANEL cell.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(viewSections)

        End Function


    End Class

End Namespace
