' Builds the purchase order editor's layout as nested sections, columns, rows and cells, placing
' controls taken from the configuration's Fields. CreateScreen assembles a fixed-height header and
' a content section, and fills the content section with the panel that GetMainPanel returns.
' GetMainPanel stacks four label/input rows above a separator and a cancel/save button row. Rows
' are reached by position after they are added, so the order of AddViewRow calls decides which
' index each cell line refers to.
Imports RalnoRo.Reporting
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.GridViews
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views


Namespace PurchaseOrder.Editor

  Public Class View

    ''' <summary>
    ''' Keeps the configuration whose Fields supply every control the layout methods place; nothing
    ''' is built until CreateScreen is called.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

      _cfg = config

    End Sub

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Returns the whole screen wrapped in a LayoutPanel tagged with the screen panel id, calling
    ''' GetMainPanel on each call to build the content.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

      Dim screen As New List(Of ViewSection) From {
        New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88}
      }

      'Header Panel
      screen(0).AddViewColumn(New ViewColumn With {
                              .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                              .BackColor = MAINFORMSV.ApplicationColor,
                              .ForeColor = MAINFORMSV.ForeColor,
                              .Padding = New Padding(10, 10, 10, 10)}
                              )
      ' Two 32-high rows hold the title and the subtitle, each spanning 100 percent of the width
      ' inside the header column's 10-pixel padding.
      screen(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      screen(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
      screen(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      screen(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

      'Content Panel
      screen.Add(New ViewSection)
      ' Unlike the header, the content section is given no height settings, and it holds a single
      ' cell wrapping the main panel with 5 pixels of side padding.
      screen(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
      screen(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                                            New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                                          }})

      Return New LayoutPanel(screen) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    Private Function GetMainPanel() As Panel

      ' The 136 height fits the four 29-high rows below plus the column's 10-pixel top and bottom
      ' padding: 4 × 29 + 20 = 136.
      Dim screen As New List(Of ViewSection) From {
        New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 136}
      }

      'Supplier Info
      screen(0).AddViewColumn(New ViewColumn With {
                              .WidthSizeType = SizeType.Absolute,
                              .Width = 600,
                              .Padding = New Padding(10, 10, 10, 10)}
                              )
      ' Each row pairs a 150-wide label with its input at 100 percent, and the 6-pixel bottom
      ' padding on both cells spaces the rows apart; ViewRows(0) to ViewRows(3) follow the order
      ' in which the rows are added.
      screen(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      screen(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PurchaseByUserDisplayNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      screen(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PurchaseByUserDisplayNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      screen(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      screen(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SupplierIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      screen(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SupplierIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      screen(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      screen(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ScheduledDeliveryDateTimeDateTimePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      screen(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ScheduledDeliveryDateTimeDateTimePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      screen(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      screen(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsAutoPopulateCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      screen(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsAutoPopulateCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' The 55 height covers the 5-high separator row, the 40-high button row and the column's
      ' 10-pixel bottom padding: 5 + 40 + 10 = 55.
      screen.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
      screen(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
      screen(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
      screen(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})
      screen(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
      ' An empty cell with no width settings comes first in the row, ahead of the two 100-wide
      ' buttons; cancel's 10-pixel right padding spaces it from save.
      screen(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
      screen(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
      screen(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

      Return New Panel(screen)

    End Function

  End Class

End Namespace
