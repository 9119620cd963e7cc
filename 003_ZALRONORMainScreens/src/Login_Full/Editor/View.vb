' Builds the login editor screen as a tree of sections, columns, rows and cells, filled with
' controls taken from the configuration's Fields. CreateScreen makes the outer layout: a fixed
' 88-pixel header holding a title and subtitle, then a content section whose single cell holds the
' panel built by GetMainPanel. GetMainPanel stacks a 165-pixel form section with five
' label-and-input rows in a 350-pixel column, then a 55-pixel button section with a separator row
' above the cancel and save buttons. Apart from the separator, every control comes from the
' configuration, so its Fields must be populated before CreateScreen runs. Each CreateScreen call
' builds new layout objects around those same control instances.
Imports ZALRONOR.Common
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace Login_Full.Editor

    Public Class View

        ''' <summary>
        ''' Set once by the constructor and read only through its Fields; it is the source of every
        ''' control placed in the layout except the separator.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The config is stored without any check, so a Nothing value only fails later, when
        ''' CreateScreen first reads _cfg.Fields.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Sections, columns and rows are reached by position (pSections(0), ViewColumns(0),
        ''' ViewRows(n)), so each index must match the order of the Add calls above it. Adding or
        ''' reordering an element means shifting every later index to match.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            Dim pSections As New List(Of ViewSection)

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''' HEADER PANEL
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            pSections.Add(New ViewSection() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 88})
            ' The column's Id comes from the library's header constant and its colours from
            ' MAINFORMSV. With 10 pixels of padding at top and bottom, the 88-pixel section leaves
            ' 68 pixels inside, which holds the two 32-pixel rows (64) with 4 to spare.
            pSections(0).AddViewColumn(New ViewColumn() With {
                    .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                    .BackColor = MAINFORMSV.ApplicationColor,
                    .ForeColor = MAINFORMSV.ForeColor,
                    .Padding = New Padding(10, 10, 10, 10)})
            ' The row is added before ViewRows(0) is read on the next statement; reading the index
            ' first would address a row that does not exist yet.
            pSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 32})
            ' A 100 percent width lets the title label take the full width of its row, since it is
            ' the only cell there.
            pSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                 .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100
                                                                 })
            ' The second 32-pixel row becomes ViewRows(1); a taller subtitle would need the
            ' section's 88-pixel height raised to keep both rows inside the padding.
            pSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 32})
            pSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                                .WidthSizeType = SizeType.Percent,
                                                                .Width = 100
                                                                })


            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''' MAIN CONTENT PANEL
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            pSections.Add(New ViewSection())
            ' The content section sets no height type or height, so unlike the header it is sized
            ' by ViewSection's own defaults. The column is tagged with the library's content-panel
            ' Id.
            pSections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' Here the cell list is assigned in the row's initializer rather than added
            ' afterwards. Calling GetMainPanel at this point builds the whole inner form while
            ' CreateScreen runs; the cell pads it by 5 pixels on the left and right.
            pSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .ViewCells = New List(Of ViewCell) From {
                                                      New ViewCell() With {
                                                          .Control = GetMainPanel(),
                                                          .Padding = New Padding(5, 0, 5, 0)}}})

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''' FINAL SCREEN ASSEMBLY
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Return New LayoutPanel(pSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

#Region " Panel(s) "

        ''' <summary>
        ''' Returns a Panel rather than a LayoutPanel, built from two stacked sections: the
        ''' connection fields and the buttons. CreateScreen is its only caller in this class.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            Dim pSections As New List(Of ViewSection)

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''' TOP PANEL - Server/database
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            pSections.Add(New ViewSection() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 165})
            ' The 10-pixel padding on every side leaves 330 pixels of width, of which each label
            ' cell takes a fixed 100. In height it leaves 165 - 20 = 145 pixels, exactly five rows
            ' of 29, so a sixth field row also needs the section height raised by 29.
            pSections(0).AddViewColumn(New ViewColumn() With {
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 350,
                    .Padding = New Padding(10, 10, 10, 10)})

            pSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29})
            ' The 6-pixel bottom padding on every field cell spaces the rows apart, leaving 23 of
            ' each row's 29 pixels for the control itself.
            pSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                 .Control = _cfg.Fields.ServerNameTextBox_Label,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The input cell is sized at 100 percent, unlike its label's fixed 100 pixels, and
            ' follows the label in the row.
            pSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                .Control = _cfg.Fields.ServerNameTextBox,
                                                                .WidthSizeType = SizeType.Percent,
                                                                .Width = 100,
                                                                .Padding = New Padding(0, 0, 0, 6)
                                                                })
            ' This row becomes index 1; the two ViewRows(1) statements below rely on it being the
            ' second row added.
            pSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29})
            pSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                 .Control = _cfg.Fields.DatabaseNameTextBox_Label,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            pSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                .Control = _cfg.Fields.DatabaseNameTextBox,
                                                                .WidthSizeType = SizeType.Percent,
                                                                .Width = 100,
                                                                .Padding = New Padding(0, 0, 0, 6)
                                                                })

            ' Third field row (index 2), built with the same fixed label width, percent input
            ' width and 6-pixel bottom padding as the rows above.
            pSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29})
            pSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                                 .Control = _cfg.Fields.UserNameTextBox_Label,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            pSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                                .Control = _cfg.Fields.UserNameTextBox,
                                                                .WidthSizeType = SizeType.Percent,
                                                                .Width = 100,
                                                                .Padding = New Padding(0, 0, 0, 6)
                                                                })
            ' Fourth field row (index 3), pairing the PasswordNameTextBox label with its input.
            pSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29})
            pSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {
                                                                 .Control = _cfg.Fields.PasswordNameTextBox_Label,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            pSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {
                                                                .Control = _cfg.Fields.PasswordNameTextBox,
                                                                .WidthSizeType = SizeType.Percent,
                                                                .Width = 100,
                                                                .Padding = New Padding(0, 0, 0, 6)
                                                                })

            ' Fifth and last field row (index 4); with it the five 29-pixel rows fill the
            ' section's 145 inner pixels.
            pSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29})
            pSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
                                                                 .Control = _cfg.Fields.VersionTextBox_Label,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            pSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
                                                                .Control = _cfg.Fields.VersionTextBox,
                                                                .WidthSizeType = SizeType.Percent,
                                                                .Width = 100,
                                                                .Padding = New Padding(0, 0, 0, 6)
                                                                })

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''' BUTTONS PANEL
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            pSections.Add(New ViewSection() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 55})
            ' The padding (5 left, 0 top, 5 right, 10 bottom) leaves 55 - 10 = 45 pixels of
            ' height, which is exactly the 5-pixel separator row plus the 40-pixel button row.
            pSections(1).AddViewColumn(New ViewColumn() With {
                    .Padding = New Padding(5, 0, 5, 10)})
            pSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 5})
            ' The separator is the only control created in this class; its cell sets no width, so
            ' its size is left to ViewCell's defaults.
            pSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separator()})
            pSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 40})
            ' This cell holds no control and sets no size. It is the first cell in the row, so the
            ' cancel and save buttons come after it.
            pSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            ' Cancel comes before save in the row. Its 10-pixel right padding puts a gap between
            ' the two buttons, and both buttons get 10 pixels of top padding inside the 40-pixel
            ' row.
            pSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                 .Control = _cfg.Fields.MainCancelButton,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 10, 10, 0)
                                                                 })
            ' Save is the last cell and has no right padding; the column's own 5-pixel right
            ' padding is what separates it from the edge.
            pSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                .Control = _cfg.Fields.MainSaveButton,
                                                                .WidthSizeType = SizeType.Absolute,
                                                                .Width = 100,
                                                                .Padding = New Padding(0, 10, 0, 0)})

            ' The two sections go to the Panel constructor in list order, top to bottom: fields
            ' first, then buttons.
            Return New Panel(pSections)
        End Function
#End Region

    End Class

End Namespace
