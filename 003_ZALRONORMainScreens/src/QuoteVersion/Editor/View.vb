Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Interfaces
Imports System.Windows.Forms

Namespace QuoteVersion.Editor
    ''' <summary>
    ''' Assembles the quote version editor screen from controls already held in the configuration's
    ''' Fields. The only controls it creates itself are a separator and an empty spacer cell.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Every label, input and button that gets placed comes from this configuration. Both
        ''' CreateScreen and GetMainPanel read it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
        ''' <summary>
        ''' Builds two stacked sections. The first is a fixed 88-pixel header with a title row and a
        ''' subtitle row. The second is the content section, which holds the panel from GetMainPanel
        ''' and has no height set here.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Dim vs As New List(Of ViewSection) From {
                                          New ViewSection() With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 88}}

            ' Together, the two 32-pixel rows below take 64 of the header section's 88 pixels.
            vs(0).AddViewColumn(New ViewColumn With {
                                      .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                      .BackColor = MAINFORMSV.ApplicationColor,
                                      .ForeColor = MAINFORMSV.ForeColor,
                                      .Padding = New Padding(10, 10, 10, 10)})
            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            ' Rows are addressed by the order they were added. ViewRows(1) only exists once this
            ' second AddViewRow has run, so reordering these lines breaks the index.
            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            vs.Add(New ViewSection)
            vs(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' The main panel is built during this call, so _cfg.Fields must already hold its
            ' controls by then.
            vs(1).ViewColumns(0).AddViewRow(
                New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                                  New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

            ' The returned panel is tagged with the SCREEN_PANEL id, next to the HEADER_PANEL and
            ' CONTENT_PANEL ids given to the columns above.
            Return New LayoutPanel(vs, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Lays out a form area above a footer. The form area is a 600-pixel-wide column holding
        ''' the quote and date inputs. The footer holds a separator and the Cancel and Save buttons.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim vs As New List(Of ViewSection) From {
                                             New ViewSection() With {
                                                       .HeightSizeType = SizeType.Absolute,
                                                       .Height = 78}}

            ' The 78-pixel section height matches the content exactly: two 29-pixel rows plus 10
            ' top and 10 bottom padding, 29+29+10+10 = 78.
            vs(0).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = SizeType.Absolute,
                                      .Width = 600,
                                      .Padding = New Padding(10, 10, 10, 10)})
            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Each label gets a fixed 100-pixel cell, while its input cell is sized as 100
            ' percent. Both cells carry 6 pixels of bottom padding.
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.QuoteByUIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.QuoteByUIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.QuoteDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.QuoteDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The 55-pixel footer height matches a 5-pixel separator row, a 40-pixel button row
            ' and the column's 10 pixels of bottom padding: 5+40+10 = 55.
            vs.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            vs(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
            vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator()})

            vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' This empty, unsized cell comes first, so Cancel and Save are the last two cells in
            ' the row. Cancel's 10-pixel right padding keeps the two buttons apart.
            vs(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            vs(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            vs(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            ' Unlike CreateScreen, this returns a plain Panel rather than a LayoutPanel, and
            ' passes Nothing for both of its other arguments.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(vs, Nothing, Nothing)

        End Function
    End Class

End Namespace
