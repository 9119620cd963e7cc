' Builds the stock-correction editor screen as a nested layout of sections, columns, rows and
' cells, where each cell holds one control. CreateScreen assembles a fixed-height header with a
' title label and a subtitle label, then a content section whose single cell holds the panel that
' GetMainPanel returns. GetMainPanel lays out seven label-and-field rows, then a separator and a
' row with Cancel and Save buttons. The only state is the configuration passed to the constructor,
' and every control placed here comes from its Fields object except the separator, which is
' created during layout.
Namespace Stock_Correction.Editor

    ''' <summary>
    ''' A View does not build or wire up controls. It only positions the ones exposed by the
    ''' configuration, so that configuration must already have its Fields populated before
    ''' CreateScreen is called.
    ''' </summary>
    Public Class View

        '========================================================================================
        ' VARIABLES / PROPERTIES - START
        '========================================================================================

        Private ReadOnly _cfg As Configuration

        '========================================================================================
        ' VARIABLES - FINISH
        '========================================================================================

        ''' <summary> 
        ''' Initialise the View class 
        ''' </summary> 
        Public Sub New(config As Configuration)
            ' Both layout methods read only this field. A configuration without Fields therefore
            ' fails when CreateScreen runs, not here.
            Me._cfg = config
        End Sub

        ''' <summary> 
        ''' Create the overall screen layout 
        ''' </summary> 
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            ' Sections are referred to later by position: index 0 is the header and index 1 is the
            ' content. Adding or reordering sections means updating every layoutSections(n) access
            ' below.
            Dim layoutSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            ' The 88-unit height fits the header contents: two 32-unit rows give 64, plus 10 top
            ' and 10 bottom padding on the column gives 84, leaving 4 units spare. Changing a row
            ' height or the padding means revisiting this number.
            layoutSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() _
            With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 88
            })

            ' The HEADER_PANEL id tags this column, and its colours come from MAINFORMSV rather
            ' than from the configuration.
            layoutSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
                                            .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                            .BackColor = MAINFORMSV.ApplicationColor,
                                            .ForeColor = MAINFORMSV.ForeColor,
                                            .Padding = New Padding(10, 10, 10, 10)
                                            })

            ' AddViewRow appends, so the ViewRows(0) and ViewRows(1) lookups that follow depend on
            ' these rows being added in this exact order.
            layoutSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() _
                                            With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 32
                                                   })

            ' The title label takes 100 percent of the row's width, because it is the only cell in
            ' the row.
            layoutSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() _
                                              With {
                                                    .Control = Me._cfg.Fields.HeaderPanelTitleLabel,
                                                    .WidthSizeType = SizeType.Percent,
                                                    .Width = 100
                                                   })

            ' This is the second 32-unit row, for the subtitle. It is reached below as
            ' ViewRows(1).
            layoutSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() _
            With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 32
            })

            layoutSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() _
                                              With {
                                                    .Control = Me._cfg.Fields.HeaderPanelSubTitleLabel,
                                                    .WidthSizeType = SizeType.Percent,
                                                    .Width = 100
            })

            ' Unlike the header, the content section sets no height, so its size is left to the
            ' ViewSection defaults.
            layoutSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())

            ' The content column gets the CONTENT_PANEL id and keeps its default colours and
            ' padding.
            layoutSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' This row's cell list is set directly in the initializer rather than through
            ' ViewCells.Add. Because GetMainPanel runs here, a new form panel is built on every
            ' CreateScreen call, inset by 5 units on the left and right.
            layoutSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                                        .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                                              {New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                                   .Control = GetMainPanel(),
                                                                   .Padding = New Padding(5, 0, 5, 0)
                                                              }}
                                                    })

            ' The finished screen is tagged SCREEN_PANEL, so the three panels built here are
            ' marked with the View constants HEADER_PANEL, CONTENT_PANEL and SCREEN_PANEL.
            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(layoutSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds two stacked sections: the form fields and the button bar. Each has an absolute
        ''' height that must match the sum of its rows plus its column's vertical padding. A field
        ''' is added by appending a row and then indexing that row by its position, in the same
        ''' order.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            ' a) form controls...
            Dim layoutSectionsForm As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            ' The 339 comes from the rows below plus the column's padding: six 29-unit rows give
            ' 174, the 145-unit notes row brings it to 319, and 10 top plus 10 bottom padding
            ' gives 339. Adding or resizing a row means updating this height.
            layoutSectionsForm.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {
                                   .HeightSizeType = SizeType.Absolute,
                                   .Height = 339
                                  })

            ' The column is fixed at 600 units wide. Inside its 10-unit side padding that leaves
            ' 580 for each row's 150-unit label cell and the percent-sized field cell beside it.
            layoutSectionsForm(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With
                                                {
                                                .WidthSizeType = SizeType.Absolute,
                                                .Width = 600,
                                                .Padding = New Padding(10, 10, 10, 10)
                                                })

            ' a.1) ProductNameTextBox...
            layoutSectionsForm(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                                            .HeightSizeType = SizeType.Absolute,
                                                            .Height = 29
                                                          })

            ' Each form row uses the same two-cell pattern: a fixed 150-unit label cell, then the
            ' field. Both have 6 units of bottom padding, which leaves a visible gap between the
            ' 29-unit rows.
            layoutSectionsForm(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                    .Control = Me._cfg.Fields.ProductNameTextBox_Label,
                                                    .WidthSizeType = SizeType.Absolute,
                                                    .Width = 150,
                                                    .Padding = New Padding(0, 0, 0, 6)
                                                  })

            ' The field is set to 100 percent width, so it takes the row's width alongside the
            ' fixed label instead of a set size.
            layoutSectionsForm(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                    .Control = Me._cfg.Fields.ProductNameTextBox,
                                                    .WidthSizeType = SizeType.Percent,
                                                    .Width = 100,
                                                    .Padding = New Padding(0, 0, 0, 6)
                                                  })

            ' a.2) ProductOptionNameTextBox...
            layoutSectionsForm(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                                            .HeightSizeType = SizeType.Absolute,
                                                            .Height = 29
                                                          })

            ' This is row index 1. Every later row reaches its cells by a hard-coded index
            ' matching the order in which rows were added, so inserting a row here shifts all the
            ' indices after it.
            layoutSectionsForm(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                    .Control = Me._cfg.Fields.ProductOptionNameTextBox_Label,
                                                    .WidthSizeType = SizeType.Absolute,
                                                    .Width = 150,
                                                    .Padding = New Padding(0, 0, 0, 6)
                                                  })

            layoutSectionsForm(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                    .Control = Me._cfg.Fields.ProductOptionNameTextBox,
                                                    .WidthSizeType = SizeType.Percent,
                                                    .Width = 100,
                                                    .Padding = New Padding(0, 0, 0, 6)
                                                  })

            ' a.3) LocationNameTextBox... 
            layoutSectionsForm(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                                                .HeightSizeType = SizeType.Absolute,
                                                                .Height = 29
                                                              })

            ' This is row index 2, with the same 150-unit label and percent-width field layout as
            ' the rows above.
            layoutSectionsForm(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                    .Control = Me._cfg.Fields.LocationNameTextBox_Label,
                                                    .WidthSizeType = SizeType.Absolute,
                                                    .Width = 150,
                                                    .Padding = New Padding(0, 0, 0, 6)
                                                  })

            layoutSectionsForm(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                    .Control = Me._cfg.Fields.LocationNameTextBox,
                                                    .WidthSizeType = SizeType.Percent,
                                                    .Width = 100,
                                                    .Padding = New Padding(0, 0, 0, 6)
                                                  })

            ' a.4) StockLocationNameTextBox... 
            layoutSectionsForm(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                                                .HeightSizeType = SizeType.Absolute,
                                                                .Height = 29
                                                              })

            ' This is row index 3. The label and text box are taken from the configuration's
            ' Fields object like every other form control.
            layoutSectionsForm(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                    .Control = Me._cfg.Fields.StockLocationNameTextBox_Label,
                                                    .WidthSizeType = SizeType.Absolute,
                                                    .Width = 150,
                                                    .Padding = New Padding(0, 0, 0, 6)
                                                  })

            layoutSectionsForm(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                    .Control = Me._cfg.Fields.StockLocationNameTextBox,
                                                    .WidthSizeType = SizeType.Percent,
                                                    .Width = 100,
                                                    .Padding = New Padding(0, 0, 0, 6)
                                                  })

            ' a.5) StockQtyTextBox...
            layoutSectionsForm(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                                                .HeightSizeType = SizeType.Absolute,
                                                                .Height = 29
                                                              })

            ' Row index 4 holds the StockQty pair. Its layout matches the ActualQty row that
            ' follows, and only the controls differ.
            layoutSectionsForm(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                    .Control = Me._cfg.Fields.StockQtyTextBox_Label,
                                                    .WidthSizeType = SizeType.Absolute,
                                                    .Width = 150,
                                                    .Padding = New Padding(0, 0, 0, 6)
                                                  })

            layoutSectionsForm(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                    .Control = Me._cfg.Fields.StockQtyTextBox,
                                                    .WidthSizeType = SizeType.Percent,
                                                    .Width = 100,
                                                    .Padding = New Padding(0, 0, 0, 6)
                                                  })

            ' a.6) ActualQtyTextBox...
            layoutSectionsForm(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                                                .HeightSizeType = SizeType.Absolute,
                                                                .Height = 29
                                                              })

            ' Row index 5 follows the same pattern, and its field and label are the last to use
            ' the 29-unit row height.
            layoutSectionsForm(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                    .Control = Me._cfg.Fields.ActualQtyTextBox_Label,
                                                    .WidthSizeType = SizeType.Absolute,
                                                    .Width = 150,
                                                    .Padding = New Padding(0, 0, 0, 6)
                                                  })

            layoutSectionsForm(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                    .Control = Me._cfg.Fields.ActualQtyTextBox,
                                                    .WidthSizeType = SizeType.Percent,
                                                    .Width = 100,
                                                    .Padding = New Padding(0, 0, 0, 6)
                                                  })

            ' a.7) NotesTextBox...
            layoutSectionsForm(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                                                .HeightSizeType = SizeType.Absolute,
                                                                .Height = 145
                                                              })

            ' The notes row is 145 units tall, against 29 for the others. Its label cell sits in
            ' the same tall row, so the label's vertical position depends on how the label control
            ' aligns inside its cell.
            layoutSectionsForm(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                    .Control = Me._cfg.Fields.NotesTextBox_Label,
                                                    .WidthSizeType = SizeType.Absolute,
                                                    .Width = 150,
                                                    .Padding = New Padding(0, 0, 0, 6)
                                                  })

            layoutSectionsForm(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                    .Control = Me._cfg.Fields.NotesTextBox,
                                                    .WidthSizeType = SizeType.Percent,
                                                    .Width = 100,
                                                    .Padding = New Padding(0, 0, 0, 6)
                                                  })

            ' b) buttons... 
            layoutSectionsForm.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {
                                          .HeightSizeType = SizeType.Absolute,
                                          .Height = 55
                                       })

            ' The button column sets no width, so it uses the default sizing. Its padding of 5
            ' left, 0 top, 5 right and 10 bottom adds the final 10 units to the 55-unit section
            ' height.
            layoutSectionsForm(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
                                                .Padding = New Padding(5, 0, 5, 10)
                                               })

            ' This 5-unit row holds the separator. It plus the 40-unit button row and the 10-unit
            ' bottom padding equals the section's 55 units.
            layoutSectionsForm(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                                .HeightSizeType = SizeType.Absolute,
                                                .Height = 5
             })

            ' This is the only control created inside the layout code rather than taken from the
            ' configuration, so each GetMainPanel call produces a new separator.
            layoutSectionsForm(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                 .Control = New RalnoRo.WinForms.Controls.Separators.Separator
                                           })

            layoutSectionsForm(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                                .HeightSizeType = SizeType.Absolute,
                                                .Height = 40
            })

            ' The first cell in the button row is empty and keeps default sizing, so it takes the
            ' row's space ahead of the two fixed 100-unit button cells that follow.
            layoutSectionsForm(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

            ' Cancel gets 10 units of top padding, which leaves 30 of the 40-unit row for the
            ' button. Its 10 units of right padding separate it from Save.
            layoutSectionsForm(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                    .Control = Me._cfg.Fields.MainCancelButton,
                                                    .WidthSizeType = SizeType.Absolute,
                                                    .Width = 100,
                                                    .Padding = New Padding(0, 10, 10, 0)
                                                  })

            ' Save also gets 10 units of top padding to line up with Cancel, but no right padding,
            ' since it is the last cell in the row.
            layoutSectionsForm(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                    .Control = Me._cfg.Fields.MainSaveButton,
                                                    .WidthSizeType = SizeType.Absolute,
                                                    .Width = 100,
                                                    .Padding = New Padding(0, 10, 0, 0)
            })

            ' return the control
            Return New RalnoRo.WinForms.Layout.Panels.Panel(layoutSectionsForm)
        End Function

    End Class

End Namespace
