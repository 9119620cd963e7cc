' Builds the layout for the create-product-from-job editor screen from view sections, columns,
' rows and cells. It places controls that already live in the configuration's Fields and creates
' only one control of its own, a separator. CreateScreen lays out a fixed-height header, holding
' the title and subtitle labels, above a content section whose single cell holds the panel that
' GetMainPanel returns. That inner panel stacks an entry section of three label-and-input rows
' over a section holding a separator and the cancel and save buttons. Rows and cells are reached
' by index, so each index depends on the order in which the earlier AddViewRow and Add calls ran.
Namespace ProductSelection_CreateFromJob.Editor
    ''' <summary>
    ''' Every call to CreateScreen builds a new set of layout objects but places the same control
    ''' instances taken from _cfg.Fields.
    ''' </summary>
    Public Class View
        ' MEMBERS

        ' ReSharper disable once NotAccessedField.Local
        Private ReadOnly _cfg As Configuration

        ' CONSTRUCTION

        Public Sub New(config As Configuration)
            ' The configuration is kept so the layout methods can reach its Fields controls;
            ' nothing else is read from it here.
            _cfg = config
        End Sub

#Region " Screen "

        ''' <summary>
        ''' Returns the outer panel tagged with the screen id. The content cell calls GetMainPanel
        ''' while the cell is being built, so the inner panel is created as part of this call.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            ' The header is the first section, fixed at 88 high, so everything in the header is
            ' reached through sectionList(0).
            Dim sectionList As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                    New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                            .Height = 88}}

            ' HEADER PANEL
            sectionList(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                                                                                .BackColor = MAINFORMSV.ApplicationColor,
                                                                                                .ForeColor = MAINFORMSV.ForeColor,
                                                                                                .Padding = New Padding(10, 10, 10, 10)})
            ' Each header row is fixed at 32 high. This row becomes ViewRows(0), and it must be
            ' added before the next statement indexes it.
            sectionList(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                       .Height = 32})
            ' The title label fills the whole row at 100 percent width.
            sectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                                                                                         .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                                                                         .Width = 100})

            ' This second row becomes ViewRows(1) and holds the subtitle; swapping the order of
            ' the two AddViewRow calls would put the labels in each other's rows.
            sectionList(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                       .Height = 32})
            sectionList(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                                                                                         .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                                                                         .Width = 100})

            ' CONTENT PANEL
            sectionList.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())
            ' Unlike the header, the content section gets no height settings; its single column
            ' carries the content panel id.
            sectionList(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' The row is built with its cell list inline. The cell's 5 left and 5 right padding
            ' insets the main panel from the screen edges.
            sectionList(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                         New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = GetMainPanel(),
                                                                                                          .Padding = New Padding(5, 0, 5, 0)}}})

            ' Nothing is passed as the second constructor argument, and the returned panel carries
            ' the screen id.
            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sectionList, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

#End Region

#Region " Panels "

        ''' <summary>
        ''' Builds the panel that fills the content cell: the entry fields on top and the button
        ''' strip below them.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel


            ' The entry section height of 107 equals its contents: three rows of 29 give 87, and
            ' the column's 10 top and 10 bottom padding bring it to 107. A fourth row would need
            ' this raised by 29 to fit.
            Dim sectionList As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                    New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                            .Height = 107}}

            ' ENTRY PANEL
            sectionList(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                                                .Width = 600,
                                                                                                .Padding = New Padding(10, 10, 10, 10)})
            ' Each entry row pairs a label cell fixed at 150 wide with an input cell sized at 100
            ' percent. The 6 bottom padding on every cell leaves a gap between the rows.
            sectionList(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                       .Height = 29})
            ' The label is added first so it sits to the left of its text box.
            sectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.NewProductNameTextBox_Label,
                                                                                                                         .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                                                                         .Width = 150,
                                                                                                                         .Padding = New Padding(0, 0, 0, 6)})

            sectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.NewProductNameTextBox,
                                                                                                                         .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                                                                         .Width = 100,
                                                                                                                         .Padding = New Padding(0, 0, 0, 6)})


            ' This second row, ViewRows(1), holds the client selection; its index has to follow
            ' the order of the AddViewRow calls.
            sectionList(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                       .Height = 29})
            sectionList(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ClientIDComboBox_Label,
                                                                                                                         .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                                                                         .Width = 150,
                                                                                                                         .Padding = New Padding(0, 0, 0, 6)})

            sectionList(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ClientIDComboBox,
                                                                                                                         .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                                                                         .Width = 100,
                                                                                                                         .Padding = New Padding(0, 0, 0, 6)})

            ' This third row, ViewRows(2), holds the end client selection and uses the same
            ' 150-wide label and percent-width input as the rows above.
            sectionList(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                       .Height = 29})
            sectionList(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.EndClientIDComboBox_Label,
                                                                                                                         .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                                                                         .Width = 150,
                                                                                                                         .Padding = New Padding(0, 0, 0, 6)})

            sectionList(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.EndClientIDComboBox,
                                                                                                                         .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                                                                         .Width = 100,
                                                                                                                         .Padding = New Padding(0, 0, 0, 6)})

            ' GRID PANEL
            sectionList.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                                    .Height = 55})
            ' The button section height of 55 is the 5-high separator row plus the 40-high button
            ' row, plus the column's 10 bottom padding: 5 + 40 + 10 = 55.
            sectionList(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            sectionList(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                       .Height = 5})

            ' The separator is the only control created here instead of being taken from the
            ' configuration.
            sectionList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})

            sectionList(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                           .Height = 40})
            sectionList(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell()) ' Spacer entry
            ' Cancel is added before save, so it comes first in the row. Its 10 right padding
            ' separates it from save, and the 10 top padding on both buttons lowers them within
            ' the 40-high row.
            sectionList(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainCancelButton,
                                                                                                           .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                                                           .Width = 100,
                                                                                                           .Padding = New Padding(0, 10, 10, 0)})
            ' Save has no right padding of its own, so it relies on the column's 5 right padding
            ' at the edge.
            sectionList(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainSaveButton,
                                                                                                           .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                                                           .Width = 100,
                                                                                                           .Padding = New Padding(0, 10, 0, 0)})


            ' Unlike CreateScreen, this returns a plain Panel built from the two sections, with no
            ' id set.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sectionList)

        End Function

#End Region

    End Class
End Namespace
