' Builds the WinForms layout for a purchase order line selector screen from controls that already
' exist on the Configuration's Fields. CreateScreen stacks a coloured header section with title
' and subtitle rows above a content section, and GetMainPanel supplies that section's single cell:
' a search row, a grid, then a separator and a Clear/Cancel button row. Each section, column and
' row is reached by index right after being added, so each add must come before the index that
' reads it.
Imports RalnoRo

Namespace PurchaseOrderLine.Selector

Public Class View

  ''' <summary>
  ''' Source of every control placed on the screen; the layout only positions them, so they must
  ''' already exist when CreateScreen runs.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#Region " Constructor "

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#End Region

#Region " Create Screen "

  ''' <summary>
  ''' Returns the whole screen as a LayoutPanel tagged SCREEN_PANEL, with a fixed-height header over
  ''' a content section that sets no height.
  ''' </summary>
  Public Function CreateScreen() As WinForms.Layout.Panels.LayoutPanel

    Dim view As New List(Of WinForms.Layout.Views.ViewSection)

    ' The 88 height fits the header: 10 top padding + 32 + 32 + 10 bottom padding = 84, leaving 4
    ' spare.
    view.Add(New WinForms.Layout.Views.ViewSection With {
      .HeightSizeType = Windows.Forms.SizeType.Absolute,
      .Height = 88
    })

    view(0).
      AddViewColumn(New WinForms.Layout.Views.ViewColumn With {
      .Id = WinForms.Constants.View.HEADER_PANEL,
      .BackColor = MAINFORMSV.ApplicationColor,
      .ForeColor = MAINFORMSV.ForeColor,
      .Padding = New Padding(10, 10, 10, 10)
    })

    ' Rows are read back as ViewRows(0) and ViewRows(1) in the order they are added, so the title
    ' row must be added before the subtitle row.
    view(0).ViewColumns(0).
      AddViewRow(New WinForms.Layout.Views.ViewRow With {
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 32
      })

    view(0).ViewColumns(0).ViewRows(0).
      ViewCells.
      Add(New WinForms.Layout.Views.ViewCell With {
        .Control = _cfg.Fields.HeaderPanelTitleLabel,
        .WidthSizeType = Windows.Forms.SizeType.Percent,
        .Width = 100
      })

    view(0).ViewColumns(0).
      AddViewRow(New WinForms.Layout.Views.ViewRow With {
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 32
      })

    view(0).ViewColumns(0).ViewRows(1).
      ViewCells.
      Add(New WinForms.Layout.Views.ViewCell With {
        .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
        .WidthSizeType = Windows.Forms.SizeType.Percent,
        .Width = 100
      })

    view.Add(New WinForms.Layout.Views.ViewSection())
    ' Unlike the header, this section and its column set no absolute size, and the single cell
    ' holds the panel from GetMainPanel with 5 of left and right padding.
    view(1).
      AddViewColumn(New WinForms.Layout.Views.ViewColumn With {
      .Id = WinForms.Constants.View.CONTENT_PANEL
    })

    view(1).ViewColumns(0).
      AddViewRow(New WinForms.Layout.Views.ViewRow With {
        .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
          New WinForms.Layout.Views.ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
        }
      })

    Return New WinForms.Layout.Panels.LayoutPanel(view, Nothing) With {.Id = WinForms.Constants.View.SCREEN_PANEL}

  End Function
  ''' <summary>
  ''' Lays out the selector body as two fixed-height sections in a Panel, with every control but the
  ''' separator read from _cfg.Fields.
  ''' </summary>
  Private Function GetMainPanel() As WinForms.Layout.Panels.Panel
    Dim view As New List(Of WinForms.Layout.Views.ViewSection)

    ' 299 is exactly the inner content plus padding: rows 29 + 250 = 279, plus 10 top and 10
    ' bottom column padding = 299.
    view.Add(New WinForms.Layout.Views.ViewSection With {
      .HeightSizeType = Windows.Forms.SizeType.Absolute,
      .Height = 299
    })
    view(0).
      AddViewColumn(New WinForms.Layout.Views.ViewColumn With {
      .WidthSizeType = Windows.Forms.SizeType.Absolute,
        .Width = 600,
      .Padding = New Padding(10, 10, 10, 10)
    })


    view(0).ViewColumns(0).
    AddViewRow(New WinForms.Layout.Views.ViewRow With {
      .HeightSizeType = Windows.Forms.SizeType.Absolute,
      .Height = 29
    })

    ' The label takes a fixed 50 width, and the search box that follows it is set to 100 percent.
    view(0).ViewColumns(0).ViewRows(0).
      ViewCells.
      Add(New WinForms.Layout.Views.ViewCell With {
        .Control = _cfg.Fields.SearchTextBox_Label,
        .WidthSizeType = Windows.Forms.SizeType.Absolute,
        .Width = 50,
        .Padding = New Padding(0, 0, 0, 6)
      })

    view(0).ViewColumns(0).ViewRows(0).
      ViewCells.
      Add(New WinForms.Layout.Views.ViewCell With {
        .Control = _cfg.Fields.SearchTextBox,
        .WidthSizeType = Windows.Forms.SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
     })

    view(0).ViewColumns(0).
    AddViewRow(New WinForms.Layout.Views.ViewRow With {
      .HeightSizeType = Windows.Forms.SizeType.Absolute,
      .Height = 250
    })

    view(0).ViewColumns(0).ViewRows(1).
      ViewCells.
      Add(New WinForms.Layout.Views.ViewCell With {
        .Control = _cfg.Fields.Grid,
        .WidthSizeType = Windows.Forms.SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
      })


    ' 55 again matches the contents: 5 separator row + 40 button row + 10 bottom padding = 55.
    view.Add(New WinForms.Layout.Views.ViewSection With {
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 55
    })

    view(1).
      AddViewColumn(New WinForms.Layout.Views.ViewColumn With {
      .Padding = New Padding(5, 0, 5, 10)
    })

    view(1).ViewColumns(0).
    AddViewRow(New WinForms.Layout.Views.ViewRow With {
      .HeightSizeType = Windows.Forms.SizeType.Absolute,
      .Height = 5
    })

    view(1).ViewColumns(0).ViewRows(0).
      ViewCells.
      Add(New WinForms.Layout.Views.ViewCell With {
        .Control = New WinForms.Controls.Separators.Separator
      })


    view(1).ViewColumns(0).
    AddViewRow(New WinForms.Layout.Views.ViewRow With {
      .HeightSizeType = Windows.Forms.SizeType.Absolute,
      .Height = 40})

    ' An empty cell with no control or size is added first, so the Clear and Cancel buttons become
    ' the second and third cells of the row.
    view(1).ViewColumns(0).ViewRows(1).
        ViewCells.
        Add(New WinForms.Layout.Views.ViewCell)

    ' The Clear button's 10 of right padding spaces it from the Cancel button added after it.
    view(1).ViewColumns(0).ViewRows(1).
      ViewCells.
      Add(New WinForms.Layout.Views.ViewCell With {
        .Control = _cfg.Fields.MainClearButton,
        .WidthSizeType = Windows.Forms.SizeType.Absolute,
        .Width = 100,
        .Padding = New Padding(0, 10, 10, 0)
      })

    view(1).ViewColumns(0).ViewRows(1).
      ViewCells.
      Add(New WinForms.Layout.Views.ViewCell With {
        .Control = _cfg.Fields.MainCancelButton,
        .WidthSizeType = Windows.Forms.SizeType.Absolute,
        .Width = 100,
        .Padding = New Padding(0, 10, 0, 0)
      })

    Return New WinForms.Layout.Panels.Panel(view, Nothing, Nothing)

  End Function

#End Region

End Class

End Namespace
