' Builds the WinForms layout tree for a database-user editor screen out of sections, columns, rows
' and cells, while Configuration supplies every control through its Fields, so this class only
' positions them. CreateScreen makes a fixed-height header holding the title and subtitle labels,
' then a content section whose single cell holds the panel returned by GetMainPanel. GetMainPanel
' stacks a 397-pixel form section of label and input rows above a 55-pixel strip with a separator
' and the Delete, Cancel and Save buttons. Each cell takes whatever control the matching field
' holds at the moment these methods run.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms
Namespace DBUser.Editor
Public Class View
    ''' <summary>
    ''' Set once in the constructor and read on every layout call; every control and label placed in
    ''' the screen comes from its Fields.
    ''' </summary>
    ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Stores the configuration without checking it; a Nothing config only fails later, when
    ''' CreateScreen first reads _cfg.Fields.
    ''' </summary>
    Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Each call builds a fresh section list and calls GetMainPanel again, but places the same
    ''' control objects from _cfg, so two calls put identical controls into two separate layout
    ''' trees.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        ' Header height is fixed at 88 pixels: two 32-pixel rows give 64, and the column's
        ' 10-pixel top and bottom padding adds 20, for 84. That leaves 4 pixels of slack, so a
        ' taller header row needs this height raised too.
        Dim viewSections = New List(Of ViewSection) From
            {
                New ViewSection With
                 {
                     .HeightSizeType = Windows.Forms.SizeType.Absolute,
                     .Height = 88
                 }
            }

        ' The header column carries the HEADER_PANEL id and takes its colours from MAINFORMSV, so
        ' it follows the application colour rather than the form's own.
        viewSections(0).AddViewColumn(New ViewColumn With
           {
               .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
               .BackColor = MAINFORMSV.ApplicationColor,
               .ForeColor = MAINFORMSV.ForeColor,
               .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
           })

        ' Rows are reached by the order in which AddViewRow was called, so ViewRows(0) and
        ' ViewRows(1) depend on this add-then-fill sequence; reordering the calls would put the
        ' labels in the wrong rows.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
        ' The title label fills the whole row width; the subtitle row below repeats the same
        ' 32-pixel, 100-percent pattern.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

        ' The content section gets no height settings, unlike the header, so its size comes from
        ' ViewSection's own defaults.
        viewSections.Add(New ViewSection)
        viewSections(1).AddViewColumn(New ViewColumn With
                {
                    .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                })

        ' Here the cell list is passed in the row initializer instead of being added after
        ' AddViewRow; the main panel gets 5 pixels of padding on the left and right only.
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
            .ViewCells = New List(Of ViewCell) From
                    {
                        New ViewCell With
                        {
                            .Control = GetMainPanel(),
                            .Padding = New Windows.Forms.Padding(5, 0, 5, 0)
                        }
                    }
            })


        ' The header section is added first and the content section second, which sets their
        ' top-to-bottom order in the returned panel, and the panel is tagged with the SCREEN_PANEL
        ' id.
        Return New LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Returns the editor body as two stacked sections: the field grid in the first section and the
    ''' button strip in the second.
    ''' </summary>
    Private Function GetMainPanel() As Panel

        ' 397 is the exact height of the field column: eight 29-pixel rows give 232, the 145-pixel
        ' signature row brings it to 377, and the column's 10-pixel top and bottom padding adds
        ' 20. Changing any row height needs this value changed to match.
        Dim viewSections = New List(Of ViewSection) From
            {
                New ViewSection With
                {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 397
                }
            }

        ' Column 1
        viewSections(0).AddViewColumn(New ViewColumn With
           {
               .WidthSizeType = Windows.Forms.SizeType.Absolute,
               .Width = 600,
               .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
           })

        ' Each field row follows one pattern: a 29-pixel row, a 150-pixel label cell, then the
        ' input in a percent-width cell, both with 6 pixels of bottom padding.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With
            {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
                })
        ' The label cell's 150-pixel fixed width keeps all labels aligned in one column across
        ' rows 0 to 8.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.UserNameTextBox_Label,
            .WidthSizeType = Windows.Forms.SizeType.Absolute,
            .Width = 150,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                        })
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.UserNameTextBox,
            .WidthSizeType = Windows.Forms.SizeType.Percent,
            .Width = 100,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                        })

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With
            {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
                })
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.DisplayNameTextBox_Label,
            .WidthSizeType = Windows.Forms.SizeType.Absolute,
            .Width = 150,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                        })
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.DisplayNameTextBox,
            .WidthSizeType = Windows.Forms.SizeType.Percent,
            .Width = 100,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                        })

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With
            {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
                })
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.UserInitialsTextBox_Label,
            .WidthSizeType = Windows.Forms.SizeType.Absolute,
            .Width = 150,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                        })
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.UserInitialsTextBox,
            .WidthSizeType = Windows.Forms.SizeType.Percent,
            .Width = 100,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                        })


        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With
            {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
                })
        ' Rows 3 and 4 hold combo boxes rather than text boxes, but they use the same 150-pixel
        ' label and percent-width input layout.
        viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.UserRoleIDComboBox_Label,
            .WidthSizeType = Windows.Forms.SizeType.Absolute,
            .Width = 150,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                        })
        viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.UserRoleIDComboBox,
            .WidthSizeType = Windows.Forms.SizeType.Percent,
            .Width = 100,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                        })

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With
            {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
                })
        viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.TeamRoleIDComboBox_Label,
            .WidthSizeType = Windows.Forms.SizeType.Absolute,
            .Width = 150,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                        })
        viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.TeamRoleIDComboBox,
            .WidthSizeType = Windows.Forms.SizeType.Percent,
            .Width = 100,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                        })

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With
            {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
                })
        viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.EmailAddressTextBox_Label,
            .WidthSizeType = Windows.Forms.SizeType.Absolute,
            .Width = 150,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                        })
        viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.EmailAddressTextBox,
            .WidthSizeType = Windows.Forms.SizeType.Percent,
            .Width = 100,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                        })

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With
            {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
                })
        viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.OfficePhoneTextBox_Label,
            .WidthSizeType = Windows.Forms.SizeType.Absolute,
            .Width = 150,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                        })
        viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.OfficePhoneTextBox,
            .WidthSizeType = Windows.Forms.SizeType.Percent,
            .Width = 100,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                        })

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With
            {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
                })

        ' Row 7 is the only row with four cells: the active label (150), its check box (40), the
        ' test-user label (140) and the test-user check box taking the rest. The fixed widths
        ' total 330 pixels.
        viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.IsActiveCheckBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                            })
        viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.IsActiveCheckBox,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 40,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                            })

        ' The 15-pixel left padding sets the second label apart from the first check box, since
        ' both share one row.
        viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.IsTestSystemUserCheckBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 140,
                .Padding = New Windows.Forms.Padding(15, 0, 0, 6)
                                            })
        viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.IsTestSystemUserCheckBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                            })


        ' The signature row is 145 pixels tall against 29 for the others, and it accounts for most
        ' of the 397-pixel section height.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With
            {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 145
                })
        viewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.UserSignatureTextBox_Label,
            .WidthSizeType = Windows.Forms.SizeType.Absolute,
            .Width = 150,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                        })

        ' The signature input follows the same percent-width pattern as the single-line inputs;
        ' only its row height differs.
        viewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.UserSignatureTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                            })


        ' Column 2
        viewSections.Add(New ViewSection With {
            .HeightSizeType = Windows.Forms.SizeType.Absolute,
            .Height = 55
        })
        ' The strip's 55-pixel height is the 5-pixel separator row plus the 40-pixel button row,
        ' plus this column's 10-pixel bottom padding.
        viewSections(1).AddViewColumn(New ViewColumn With
        {
            .Padding = New Windows.Forms.Padding(5, 0, 5, 10)
        })
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow() With
            {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 5
                })
        ' The separator cell gives no width settings, so it takes the cell's default sizing across
        ' the 5-pixel row.
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator()})

        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow() With
                {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 40
                    })
        ' An empty cell with no control and no size settings sits before the three buttons in the
        ' same row, so the buttons come after it in cell order.
        viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())

        ' Buttons are added in the order Delete, Cancel, Save, and that order places them left to
        ' right. Each button is 100 pixels wide with 10 pixels of top padding.
        viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.MainDeleteButton,
            .WidthSizeType = Windows.Forms.SizeType.Absolute,
            .Width = 100,
            .Padding = New Windows.Forms.Padding(0, 10, 10, 0)
                                        })
        ' Delete and Cancel carry 10 pixels of right padding to space the buttons apart.
        viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.MainCancelButton,
            .WidthSizeType = Windows.Forms.SizeType.Absolute,
            .Width = 100,
            .Padding = New Windows.Forms.Padding(0, 10, 10, 0)
                                        })

        ' Save is the last button and has no right padding, so no gap is left after it.
        viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.MainSaveButton,
            .WidthSizeType = Windows.Forms.SizeType.Absolute,
            .Width = 100,
            .Padding = New Windows.Forms.Padding(0, 10, 0, 0)
                                        })
        ' This inner panel gets no id, unlike the screen and header panels built in CreateScreen.
        Return New Panel(viewSections)
    End Function

End Class
End Namespace
