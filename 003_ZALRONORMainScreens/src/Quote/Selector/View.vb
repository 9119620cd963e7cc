' Builds the layout for the quote selector screen as nested sections, columns, rows and cells that
' place controls from the shared Fields object. CreateScreen stacks a fixed-height coloured header
' above a content section. That section's single cell holds the panel from GetMainPanel, which
' lays out a search row, a grid and a footer with clear and cancel buttons.
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls

Namespace Quote.Selector
  Public Class View
    Private ReadOnly _cfg As Configuration
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    Public Function CreateScreen() As LayoutPanel
      Dim sections As New List(Of ViewSection) From {
        New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88}}
      sections(0).AddViewColumn(New ViewColumn With {.Id = HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor,
                                                     .Padding = New Padding(10, 10, 10, 10)})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

      ' Unlike the header, the content section is given no fixed height.
      sections.Add(New ViewSection)
      sections(1).AddViewColumn(New ViewColumn With {.Id = CONTENT_PANEL})
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

      Return New LayoutPanel(sections, Nothing) With {.Id = SCREEN_PANEL}
    End Function

    Private Function GetMainPanel() As Panel
      Dim sections As New List(Of ViewSection) From {
        New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 299}}
      sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      ' The label keeps a fixed width of 50 while the search box is sized by percentage. Both keep
      ' 6 units of bottom padding.
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SearchTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 50,
                                                                              .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SearchTextBox, .WidthSizeType = SizeType.Percent, .Width = 100,
                                                                              .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 250})
      sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' The footer height of 55 equals the 5-high separator row plus the 40-high button row plus
      ' 10 bottom padding.
      sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
      sections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
      sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separators.Separator})
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
      ' This cell holds no control and sits before the Clear and Cancel buttons, leaving that part
      ' of the row blank.
      sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
      sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainClearButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
      ' Cancel has no right padding while Clear keeps 10, which sets the gap between the two
      ' buttons.
      sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

      Return New Panel(sections, Nothing, Nothing)
    End Function

  End Class
End Namespace
