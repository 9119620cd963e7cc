' Lays out a purchase order credit line editor screen by placing controls from the configuration's
' Fields into nested sections, columns, rows and cells. CreateScreen builds a screen panel with
' two sections: a fixed-height header holding the title and subtitle labels, and a content section
' whose single cell holds the panel built by GetMainPanel. GetMainPanel stacks label and input
' rows in a fixed-size column, then adds a button strip with a separator and the delete, cancel
' and save buttons. The view only arranges controls. It reads them from _cfg.Fields when
' CreateScreen runs, so the configuration must already hold them.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Constants
Imports ZALRONOR.Main.Utils.ViewUtils
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Namespace PurchaseOrderCreditLine.Editor
    Public Class View
        ''' <summary>
        ''' The only state the view keeps; it is set once in the constructor and read by both layout
        ''' methods.
        ''' </summary>
        Private ReadOnly _cfg As ZALRONOR.Main.Screens.PurchaseOrderCreditLine.Editor.Configuration


        ''' <summary>
        ''' The configuration is stored unchecked; a null value would only fail later, when
        ''' CreateScreen reads _cfg.Fields.
        ''' </summary>
        Public Sub New(config As ZALRONOR.Main.Screens.PurchaseOrderCreditLine.Editor.Configuration)
            _cfg = config
        End Sub


        ''' <summary>
        ''' The header height of 88 fits two 32px rows plus 10px top and bottom column padding (32 +
        ''' 32 + 20 = 84), leaving 4px spare; adding a header row means raising 88.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' Sections are later addressed by index (0 for the header, 1 for the content), so the
            ' order of the Add calls must match those indexes.
            Dim Sections As New List(Of ViewSection)

            ' Add header section
            Sections.Add(New ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 88})


            ' The header column takes its colours from MAINFORMSV and is tagged with the library's
            ' header panel id.
            Sections(0).AddViewColumn(New ViewColumn With {
                                      .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                      .BackColor = MAINFORMSV.ApplicationColor,
                                       .ForeColor = MAINFORMSV.ForeColor,
                                     .Padding = New Padding(10, 10, 10, 10)})

            ' Column: 1    -- Header label
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' A Percent width of 100 lets each header label span the whole row.
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})


            ' Unlike the header, this section is given no height here, so its sizing is left to
            ' the ViewSection defaults.
            Sections.Add(New ViewSection)

            ' Add top row in view
            Sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' The row's cell list is assigned directly rather than filled through ViewCells.Add.
            ' GetMainPanel runs on every CreateScreen call, so each screen gets new layout panels
            ' around the same field controls.
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .ViewCells = New List(Of ViewCell)({New ViewCell With {
                                                   .Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}})})

            ' The outer panel carries the screen panel id, matching the header and content ids set
            ' above.
            Return New LayoutPanel(Sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function


        ''' <summary>
        ''' The section height of 397 is derived from the rows: eight 29px rows plus the 145px notes
        ''' row give 377, and the column's 10px top and bottom padding bring it to 397. Adding or
        ''' resizing a row requires changing this value. The 600px column leaves 580px inside its
        ''' padding.
        ''' </summary>
        Private Function GetMainPanel() As Layout.Panels.Panel
            Dim Sections As New List(Of ViewSection)

            ' Add 1 section for all rows
            Sections.Add(New ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 397})

            ' Add one column for all rows
            Sections(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = SizeType.Absolute,
                .Width = 600,
                .Padding = New Padding(10, 10, 10, 10)})

            ' Column: 1     -- Supplier Name
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Each input row pairs a 150px label with a control sized at Percent 100, so the
            ' control fills what the label leaves. The 6px bottom padding leaves 23px of each 29px
            ' row for the control.
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                 .Control = _cfg.Fields.SupplierNameTextBox_Label,
                .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Absolute, .Width = 150})

            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.SupplierNameTextBox,
                .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Percent, .Width = 100})


            ' Column: 2     -- OrderDateTime
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' ViewRows(n) refers to the row just added by AddViewRow, so inserting a row in the
            ' middle means renumbering every later index.
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.OrderDateTimeTextBox_Label,
                .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Absolute, .Width = 150})

            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.OrderDateTimeTextBox,
                .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Percent, .Width = 100})

            ' Column: 3     -- Credit Type
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.CreditTypeIDComboBox_Label,
                .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Absolute, .Width = 150})

            Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.CreditTypeIDComboBox,
                .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Percent, .Width = 100})

            ' Column: 4     -- Purchase Order Line
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            Sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.PurchaseOrderLineIDSelector_Label,
                .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Absolute, .Width = 150})

            Sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.PurchaseOrderLineIDSelector,
                .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Percent, .Width = 100})

            ' The selector button takes a fixed 37px with 6px left padding, so the selector itself
            ' shrinks by that amount rather than the label.
            Sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.PurchaseOrderLineIDSelector_Button,
                .WidthSizeType = SizeType.Absolute, .Width = 37,
                                 .Padding = New Padding(6, 0, 0, 6)})

            ''Order Line Summary
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Rows from here on follow the same 150px label plus Percent 100 control pattern.
            Sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.OrderLineSummaryTextBox_Label, .Padding = New Padding(0, 0, 0, 6),
                .WidthSizeType = SizeType.Absolute, .Width = 150})
            Sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.OrderLineSummaryTextBox, .Padding = New Padding(0, 0, 0, 6),
                .WidthSizeType = SizeType.Percent, .Width = 100})

            ''ProductOption
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            Sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.ProductOptionIDComboBox_Label, .Padding = New Padding(0, 0, 0, 6),
                .WidthSizeType = SizeType.Absolute, .Width = 150})
            Sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.ProductOptionIDComboBox, .Padding = New Padding(0, 0, 0, 6),
                .WidthSizeType = SizeType.Percent, .Width = 100})

            ''Credit Item Qty
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            Sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.CreditItemQtyTextBox_Label, .Padding = New Padding(0, 0, 0, 6),
                .WidthSizeType = SizeType.Absolute, .Width = 150})
            Sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.CreditItemQtyTextBox, .Padding = New Padding(0, 0, 0, 6),
                .WidthSizeType = SizeType.Percent, .Width = 100})

            ''Credit Item Price(per item)
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            Sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.CreditItemPriceTextBox_Label, .Padding = New Padding(0, 0, 0, 6),
                .WidthSizeType = SizeType.Absolute, .Width = 150})
            ' Row 7 receives four cells, the price pair and the credit total pair. The total
            ' label's 15px left padding separates the two pairs visually.
            Sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.CreditItemPriceTextBox, .Padding = New Padding(0, 0, 0, 6),
                .WidthSizeType = SizeType.Percent, .Width = 100})

            'Credit Total
            Sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.CreditLinePriceTextBox_Label, .Padding = New Padding(15, 0, 0, 6),
                .WidthSizeType = SizeType.Absolute, .Width = 150})
            Sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.CreditLinePriceTextBox, .Padding = New Padding(0, 0, 0, 6),
                .WidthSizeType = SizeType.Percent, .Width = 100})

            ''Notes
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 145})
            ' The notes row is 145px, so the notes control gets far more height than the
            ' single-line fields.
            Sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.NotesTextBox_Label, .Padding = New Padding(0, 0, 0, 6),
                .WidthSizeType = SizeType.Absolute, .Width = 150})
            Sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.NotesTextBox, .Padding = New Padding(0, 0, 0, 6),
                .WidthSizeType = SizeType.Percent, .Width = 100})

            ' Add main panel which will include buttons. Make it container for one column and one row
            ' Add 1 section. Rows will define height for buttons
            Sections.Add(New ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 55})

            ' The only purpose of that is to add margin and separate buttons from other controls
            Sections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

            ' 5px hight separator
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            ' The button section height of 55 is the 5px separator row plus the 40px button row
            ' plus the column's 10px bottom padding.
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Controls.Separators.Separator})

            ' Add row which will host all buttons
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})

            ' Add buttons. Bottom buttons are always right aligned so I use cellpadding widths
            ' Delete, cancel and save row
            Sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
            ' Each button is a fixed 100px wide. The 10px top padding leaves 30px of the 40px row
            ' for the button. A 10px right padding spaces delete from cancel and cancel from save,
            ' and save has none, so it sits at the right edge.
            Sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                 .Control = _cfg.Fields.MainDeleteButton, .Padding = New Padding(0, 10, 10, 0),
                .WidthSizeType = SizeType.Absolute, .Width = 100})

            Sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                 .Control = _cfg.Fields.MainCancelButton, .Padding = New Padding(0, 10, 10, 0),
                .WidthSizeType = SizeType.Absolute, .Width = 100})

            Sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                 .Control = _cfg.Fields.MainSaveButton, .Padding = New Padding(0, 10, 0, 0),
                .WidthSizeType = SizeType.Absolute, .Width = 100})

            ' The returned panel becomes the single cell of the content section in CreateScreen.
            Return New Panel(Sections)
        End Function

    End Class
End Namespace
