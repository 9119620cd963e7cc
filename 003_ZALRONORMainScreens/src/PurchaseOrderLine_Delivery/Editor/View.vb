' Lays out an editor screen for recording a delivery against a purchase order line. The screen has
' a coloured header holding a title and a subtitle, a fixed-size form of label and field rows, and
' a Cancel/Save button bar. Every control comes from the Fields of the Configuration passed to the
' constructor, and this code only places those controls in a grid of sections, columns, rows and
' cells. CreateScreen is the entry point: it calls GetMainPanel and puts the form panel inside its
' own content section.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls.Separators

Namespace PurchaseOrderLine_Delivery.Editor
''' <summary>
''' Owns no controls of its own apart from the separator. It only arranges the controls held by the
''' configuration, so each call to CreateScreen places those same control instances in a new layout.
''' </summary>
Public Class View

  ''' <summary>
  ''' Holds the configuration whose Fields supplies every label, text box, combo box and button
  ''' placed on the screen.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Stores the configuration without checking it. A Nothing config only surfaces later, when
  ''' CreateScreen first reads Fields.
  ''' </summary>
  Sub New(ByVal config As Configuration)
    Me._cfg = config
  End Sub

#Region "Create Screen"

  ''' <summary>
  ''' Builds two sections: a header with a fixed height of 88 pixels, and a content section with no
  ''' size set. The content section therefore uses whatever default sizing ViewSection has.
  ''' </summary>
  Public Function CreateScreen() As LayoutPanel

    ' Header Section
    Dim sections As New List(Of ViewSection) From {
      New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 88}
    }

    ' The header column has 10 pixels of padding on each side. With two 32-pixel rows inside, 10 +
    ' 32 + 32 + 10 = 84 pixels, which fits in the 88-pixel section with 4 pixels left over.
    sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
    ' A row must be added before it can be indexed. ViewRows(n) follows the order in which
    ' AddViewRow was called, so the title row is index 0.
    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = Me._cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
    ' The subtitle is in row index 1 because its row was the second one added to this column.
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = Me._cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

    ' Content Section
    sections.Add(New ViewSection())
    ' The column is tagged CONTENT_PANEL so the content area can be found by that id.
    sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
    ' Uses a single row with one cell for the whole form panel, padded 5 pixels left and right.
    ' GetMainPanel runs on every CreateScreen call and builds a fresh panel around the same field
    ' controls.
    sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = Me.GetMainPanel(), .Padding = New Windows.Forms.Padding(5, 0, 5, 0)}
    }})

    ' The outer layout is tagged SCREEN_PANEL, unlike the untagged inner panel returned by
    ' GetMainPanel.
    Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
  End Function

  ''' <summary>
  ''' Builds the form as two local sections, indexed 0 and 1 in this method's own list, separate
  ''' from the list in CreateScreen. Section 0 holds twelve label/field rows and section 1 holds the
  ''' button bar.
  ''' </summary>
  Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

    ' Content Panel
    Dim sections As New List(Of ViewSection) From {
      New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 484}
    }
    ' The form height is exactly accounted for: eleven 29-pixel rows (319) plus the 145-pixel
    ' notes row gives 464, and adding 10 pixels of top and bottom padding gives 484. Adding or
    ' resizing a row means changing this height, or the last rows will not fit. The 600-pixel
    ' column leaves 580 pixels of width inside its padding.
    sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 600, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

    ' Row 1
    sections(0).ViewColumns(0).AddViewRow(
       New ViewRow With {
         .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    ' Each form row uses the same pattern: a 150-pixel label cell, then the field cell set to 100
    ' percent. The 6-pixel bottom padding leaves 23 pixels of a 29-pixel row for the control
    ' itself.
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
      New ViewCell With {
      .Control = Me._cfg.Fields.ProductNameTextBox_Label,
      .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150,
      .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    ' Full control
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
     New ViewCell With {
     .Control = Me._cfg.Fields.ProductNameTextBox,
     .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100,
     .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

    ' Row 2
    sections(0).ViewColumns(0).AddViewRow(
       New ViewRow With {
         .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    ' Row index 1 matches the second AddViewRow call. Inserting a row earlier would require
    ' shifting every later ViewRows(n) index by one.
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
      New ViewCell With {
      .Control = Me._cfg.Fields.ProductOptionNameTextBox_Label,
      .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150,
      .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    ' Full control
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
     New ViewCell With {
     .Control = Me._cfg.Fields.ProductOptionNameTextBox,
     .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100,
     .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

    ' Row 3
    sections(0).ViewColumns(0).AddViewRow(
       New ViewRow With {
         .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    ' Row 3 follows the same label/field pattern, in ViewRows(2).
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
      New ViewCell With {
      .Control = Me._cfg.Fields.PurchaseOrderLineNoTextTextBox_Label,
      .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150,
      .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    ' Full control
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
     New ViewCell With {
     .Control = Me._cfg.Fields.PurchaseOrderLineNoTextTextBox,
     .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100,
     .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

    ' Row 4
    sections(0).ViewColumns(0).AddViewRow(
       New ViewRow With {
         .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(
      New ViewCell With {
      .Control = Me._cfg.Fields.SupplierNameTextBox_Label,
      .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150,
      .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    ' Full control
    sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(
     New ViewCell With {
     .Control = Me._cfg.Fields.SupplierNameTextBox,
     .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100,
     .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

    ' Row 5
    sections(0).ViewColumns(0).AddViewRow(
       New ViewRow With {
         .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    ' The quantity rows begin here. Item, outstanding, delivery, non-delivery, faulty and reject
    ' quantities take rows 4 through 9 in that order.
    sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(
      New ViewCell With {
      .Control = Me._cfg.Fields.ItemQtyTextBox_Label,
      .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150,
      .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    ' Full control
    sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(
     New ViewCell With {
     .Control = Me._cfg.Fields.ItemQtyTextBox,
     .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100,
     .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

    ' Row 6
    sections(0).ViewColumns(0).AddViewRow(
       New ViewRow With {
         .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(
      New ViewCell With {
      .Control = Me._cfg.Fields.OutstandingQtyTextBox_Label,
      .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150,
      .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    ' Full control
    sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(
     New ViewCell With {
     .Control = Me._cfg.Fields.OutstandingQtyTextBox,
     .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100,
     .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

    ' Row 7
    sections(0).ViewColumns(0).AddViewRow(
       New ViewRow With {
         .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(
      New ViewCell With {
      .Control = Me._cfg.Fields.DeliveryQtyTextBox_Label,
      .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150,
      .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    ' Full control
    sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(
     New ViewCell With {
     .Control = Me._cfg.Fields.DeliveryQtyTextBox,
     .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100,
     .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

    ' Row 8
    sections(0).ViewColumns(0).AddViewRow(
       New ViewRow With {
         .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    ' Non-delivery quantity sits at index 7, directly under delivery quantity, keeping the
    ' quantity fields together.
    sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(
      New ViewCell With {
      .Control = Me._cfg.Fields.NonDeliveryQtyTextBox_Label,
      .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150,
      .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    ' Full control
    sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(
     New ViewCell With {
     .Control = Me._cfg.Fields.NonDeliveryQtyTextBox,
     .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100,
     .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

    ' Row 9
    sections(0).ViewColumns(0).AddViewRow(
       New ViewRow With {
         .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(
      New ViewCell With {
      .Control = Me._cfg.Fields.FaultyQtyTextBox_Label,
      .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150,
      .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    ' Full control
    sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(
     New ViewCell With {
     .Control = Me._cfg.Fields.FaultyQtyTextBox,
     .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100,
     .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

    ' Row 10
    sections(0).ViewColumns(0).AddViewRow(
       New ViewRow With {
         .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    ' Reject quantity at index 9 is the last of the quantity rows.
    sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(
      New ViewCell With {
      .Control = Me._cfg.Fields.RejectQtyTextBox_Label,
      .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150,
      .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    ' Full control
    sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(
     New ViewCell With {
     .Control = Me._cfg.Fields.RejectQtyTextBox,
     .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100,
     .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

    ' Row 11
    sections(0).ViewColumns(0).AddViewRow(
       New ViewRow With {
         .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    ' The stock location row holds a combo box rather than a text box. The cell sizing and padding
    ' are the same as for the text rows.
    sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(
      New ViewCell With {
      .Control = Me._cfg.Fields.DeliveryStockLocationIDComboBox_Label,
      .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150,
      .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    ' Full control
    sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(
     New ViewCell With {
     .Control = Me._cfg.Fields.DeliveryStockLocationIDComboBox,
     .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100,
     .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

    ' Row 12
    sections(0).ViewColumns(0).AddViewRow(
       New ViewRow With {
         .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 145})
    ' The notes row is 145 pixels tall instead of 29. After the 6-pixel bottom padding, this
    ' leaves 139 pixels for the notes control.
    sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(
      New ViewCell With {
      .Control = Me._cfg.Fields.NotesTextBox_Label,
      .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150,
      .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    ' Full control
    sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(
     New ViewCell With {
     .Control = Me._cfg.Fields.NotesTextBox,
     .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100,
     .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

    ' Buttons Section
    sections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 55})
    ' The button section's height also adds up exactly: a 5-pixel separator row plus a 40-pixel
    ' button row is 45, and the 10-pixel bottom padding brings it to 55.
    sections(1).AddViewColumn(New ViewColumn With {.Padding = New Windows.Forms.Padding(5, 0, 5, 10)})

    ' Row 1
    sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 5})
    ' A new Separator is created on each call, so it is the one control here that does not come
    ' from the configuration.
    sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator()})

    ' Row 2
    sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 40})

    ' Cancel Button
    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
    ' An empty cell with no width set comes first in this row, so the two fixed 100-pixel buttons
    ' come after whatever width that cell takes. The 10-pixel top padding leaves 30 of the row's
    ' 40 pixels for each button, and Cancel's 10-pixel right padding is the gap before Save.
    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = Me._cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 10, 10, 0)})
    ' Save Button
    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = Me._cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 10, 0, 0)})

    ' Returns a plain Panel rather than a LayoutPanel and sets no Id on it. CreateScreen supplies
    ' the surrounding tagged layout.
    Return New RalnoRo.WinForms.Layout.Panels.Panel(sections)
  End Function

#End Region

End Class
End Namespace
