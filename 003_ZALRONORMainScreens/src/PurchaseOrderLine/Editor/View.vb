' Builds the purchase order line editor screen as nested layout sections whose controls come from
' the Configuration's Fields. CreateScreen stacks a fixed-height coloured header with title and
' subtitle above a content section, and GetMainPanel supplies that content's single cell. The main
' panel holds six label-and-field rows followed by a footer with a separator and the Delete,
' Cancel and Save buttons. Apart from the separator, View creates no controls of its own; it only
' places the shared Fields instances.
Imports ZALRONOR.Common.Enumerations
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Sections
Imports RalnoRo.WinForms.Controls.Groups

Namespace PurchaseOrderLine.Editor
Public Class View

    ''' <summary>
    ''' Holds the configuration whose Fields supplies every placed control except the footer
    ''' separator.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' No null check is made here, so passing Nothing only fails later, when CreateScreen first
    ''' reads _cfg.Fields.
    ''' </summary>
    Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Rows and cells are reached by position, such as ViewRows(1), so each index must match the
    ''' order in which rows were added. Inserting a row means renumbering every later index in the
    ''' same column.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        ' The 88-pixel height holds two 32-pixel rows plus 10 pixels of top and bottom padding,
        ' which is 84, leaving 4 pixels of slack.
        Dim viewSections As New List(Of ViewSection) From {
            New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}
            }

        'header panel
        viewSections(0).AddViewColumn(New ViewColumn With {.Id = Global.RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        'form panel
        viewSections.Add(New ViewSection())
        ' This section sets no height, unlike the 88-pixel header above it, and it holds only the
        ' panel built by GetMainPanel.
        viewSections(1).AddViewColumn(New ViewColumn With {.Id = Global.RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        ' The main panel is inset 5 pixels on the left and right, with no top or bottom padding.
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = {New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}.ToList})

        ' The three Id values come from the library's View constants, tagging the header, content
        ' and whole screen.
        Return New LayoutPanel(viewSections) With {.Id = Global.RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function


    ''' <summary>
    ''' Gives the editor a fixed 194-pixel field block over a 55-pixel footer, returned as one Panel
    ''' for CreateScreen to embed.
    ''' </summary>
    Private Function GetMainPanel() As Panel
        ' The height of 194 is six 29-pixel rows, which is 174, plus 10 top and 10 bottom padding.
        ' Adding a field row needs 29 more pixels here, or the last row is squeezed.
        Dim viewSections As New List(Of ViewSection) From {
            New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 194}
            }
        'header
        viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
        ' In each row, the 150-pixel label column is fixed and the field takes the percent-sized
        ' remainder of the 600-pixel column, which has 580 pixels inside its padding. The 6-pixel
        ' bottom padding spaces the rows apart.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PurchaseOrderLineNoTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PurchaseOrderLineNoTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        '
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProductTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProductTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        '
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SupplierProductIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SupplierProductIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        '
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProductOptionIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProductOptionIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        '
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BatchQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BatchQtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' The second label in this row and the next is 120 pixels wide, and its 15-pixel left
        ' padding separates it from the first field. That leaves both fields at Percent 100,
        ' sharing what the 150 and 120 fixed widths leave of the row.
        viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ItemQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(15, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ItemQtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        '
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BatchPriceTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BatchPriceTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LinePriceTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(15, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LinePriceTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        'footer
        viewSections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        ' The footer height of 55 is the 5-pixel separator row plus the 40-pixel button row, plus
        ' this column's 10-pixel bottom padding, with zero top padding.
        viewSections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separator})
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        ' This cell has no control and no size, so it takes the leading part of the row ahead of
        ' the three 100-pixel buttons.
        viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
        ' The Delete and Cancel buttons carry 10 pixels of right padding to space the buttons
        ' apart, while Save has none so it sits against the column's 5-pixel right padding.
        viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

        ' Sections are passed in order, so the field block renders above the footer.
        Return New Panel(viewSections)
    End Function

End Class
End Namespace
