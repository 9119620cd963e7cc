' Builds the job product editor's layout from sections, columns, rows and cells, and places the
' controls held by the configuration's Fields into them. CreateScreen makes the outer screen: a
' fixed-height header with a title and a subtitle, then a content section. It fills the content
' section with the panel from GetMainPanel, which holds four label and input rows followed by a
' separator and the Cancel and Save buttons. Nothing is created until CreateScreen runs, and every
' control comes from _cfg.Fields, so those fields must already exist at that point.
Imports ZALRONOR.Main.Screens.JobProduct.Editor.Fields
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace JobProduct.Editor
    Public Class View


        ''' <summary>
        ''' Source of every editor control placed in the layout. The view keeps it but never
        ''' replaces it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Each sub-element is reached by index straight after it is added, so the indices depend
        ''' on the order of the Add and AddViewRow calls. Moving a call shifts them.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            Dim viewSections As New List(Of ViewSection)
            ' Header section: its two 32-pixel rows and the column's 10-pixel top and bottom
            ' padding come to 84 of its 88 pixels.
            viewSections.Add(New ViewSection With {
                             .HeightSizeType = Windows.Forms.SizeType.Absolute,
                             .Height = 88})

            viewSections(0).AddViewColumn(
                New ViewColumn With {
                    .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                    .BackColor = ApplicationColor,
                    .ForeColor = MAINFORMSV.ForeColor,
                    .Padding = New Padding(10, 10, 10, 10)})

            ' Row 0 holds the title and row 1 holds the subtitle. Each is a single cell at 100
            ' percent width.
            viewSections(0).ViewColumns(0).AddViewRow(
                New ViewRow With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 32})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell With {
                    .Control = _cfg.Fields.HeaderPanelTitleLabel,
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100})
            viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 32})
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New ViewCell With {
                    .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100})
            ' No height is set for the content section, so it keeps the ViewSection default rather
            ' than a fixed size.
            viewSections.Add(New ViewSection)

            viewSections(1).AddViewColumn(New ViewColumn With {.Id = CONTENT_PANEL})

            ' GetMainPanel is called while this row is built, so the inner panel is created at the
            ' same moment as the screen.
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                 .ViewCells = New List(Of ViewCell)(
                                                                      {New ViewCell With {
                                                                       .Control = GetMainPanel(),
                                                                       .Padding = New Padding(5, 0, 5, 0)}
                                                                       })})

            Return New LayoutPanel(viewSections) With {.Id = SCREEN_PANEL}


        End Function

        ''' <summary>
        ''' Builds the form body as two fixed-height sections. The first holds the input rows and
        ''' the second holds the separator and the action buttons.
        ''' </summary>
        Private Function GetMainPanel() As Panels.Panel
            Dim viewSections As New List(Of ViewSection)
            ' 136 pixels fits four 29-pixel rows (116) plus the column's 10-pixel top and bottom
            ' padding (20).
            viewSections.Add(New ViewSection With {
                             .HeightSizeType = Windows.Forms.SizeType.Absolute,
                             .Height = 136})

            ' The fields column is fixed at 600 pixels. Each row gives its label a fixed 150
            ' pixels and its input 100 percent, so the input gets whatever width the label leaves.
            viewSections(0).AddViewColumn(
                New ViewColumn With {
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 600,
                    .Padding = New Padding(10, 10, 10, 10)
                    })

            viewSections(0).ViewColumns(0).AddViewRow(
                New ViewRow With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 29})
            ' Every label and input cell has 6 pixels of bottom padding, which spaces the rows
            ' inside their 29 pixels.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell With {
                    .Control = _cfg.Fields.ProductTypeIDComboBox_Label,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 150,
                    .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell With {
                    .Control = _cfg.Fields.ProductTypeIDComboBox,
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)})


            viewSections(0).ViewColumns(0).AddViewRow(
                New ViewRow With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New ViewCell With {
                    .Control = _cfg.Fields.ProductIDComboBox_Label,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 150,
                    .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New ViewCell With {
                    .Control = _cfg.Fields.ProductIDComboBox,
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)})


            viewSections(0).ViewColumns(0).AddViewRow(
                New ViewRow With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                New ViewCell With {
                    .Control = _cfg.Fields.ProductOptionIDComboBox_Label,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 150,
                    .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                New ViewCell With {
                    .Control = _cfg.Fields.ProductOptionIDComboBox,
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)})

            ' The quantity row goes at index 3. Adding another field row here means adding 29
            ' pixels to section 0's height, or the rows no longer fit it.
            viewSections(0).ViewColumns(0).AddViewRow(
                New ViewRow With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(
                New ViewCell With {
                    .Control = _cfg.Fields.ItemQtyTextBox_Label,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 150,
                    .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(
                New ViewCell With {
                    .Control = _cfg.Fields.ItemQtyTextBox,
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)})

            ' 55 pixels covers the 5-pixel separator row, the 40-pixel button row and the column's
            ' 10 pixels of bottom padding.
            viewSections.Add(New ViewSection With {
                             .HeightSizeType = Windows.Forms.SizeType.Absolute,
                             .Height = 55})


            viewSections(1).AddViewColumn(
               New ViewColumn With {
                   .Padding = New Padding(5, 0, 5, 10)
                   })

            viewSections(1).ViewColumns(0).AddViewRow(
                New ViewRow With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 5})
            viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
               New ViewCell With {
                   .Control = New Controls.Separators.Separator})

            viewSections(1).ViewColumns(0).AddViewRow(
                New ViewRow With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 40})

            ' This empty cell sits ahead of both buttons and has no control or size of its own.
            viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)


            ' Cancel's 10-pixel right padding keeps a gap before Save, which has no right padding.
            viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
               New ViewCell With {
                   .Control = _cfg.Fields.MainCancelButton,
                   .WidthSizeType = Windows.Forms.SizeType.Absolute,
                   .Width = 100,
                   .Padding = New Padding(0, 10, 10, 0)})
            viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New ViewCell With {
                    .Control = _cfg.Fields.MainSaveButton,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 100,
                    .Padding = New Padding(0, 10, 0, 0)})


            ' Only the panel is returned. CreateScreen puts it into the content row.
            Return New Panels.Panel(viewSections)
        End Function


    End Class

End Namespace
