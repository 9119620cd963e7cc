' Builds the purchase order delivery editor screen as nested sections, columns, rows and cells
' that hold the controls created by Fields. CreateScreen makes a fixed-height header with the
' title and subtitle labels, plus a content section whose single cell is the panel from
' GetMainPanel. GetMainPanel lays out the order number and supplier rows above a separator and the
' Close and Save buttons. Sections, rows and cells are reached by index right after they are
' added, so the order of the Add calls decides which index each one gets.
Imports ZALRONOR.Main.Screens.PurchaseOrder_Delivery.Editor
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Views
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Layout.Panels

Namespace PurchaseOrder_Delivery.Editor
    Public Class View

        ''' <summary>
        ''' CreateScreen and GetMainPanel read every control through _cfg.Fields, so those controls
        ''' need to exist before either runs.
        ''' </summary>
        ReadOnly _cfg As Configuration


        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Returns the whole screen as a LayoutPanel tagged SCREEN_PANEL, with section 0 as the
        ''' header and section 1 as the content.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' Header height 88 fits its content: two 32-high rows plus 10 padding at top and
            ' bottom comes to 84.
            Dim layout As New List(Of ViewSection) From {
                 New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88}
             }

            'Setup the main layout panel detailed "Header" and "Content" sections.  The header displays information and an exit button.  The content displays all of the stuff which the user interacts with.

            'Setup Header Panel
            layout(0).AddViewColumn(New ViewColumn With {
                         .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                         .BackColor = MAINFORMSV.ApplicationColor,
                         .ForeColor = MAINFORMSV.ForeColor,
                         .Padding = New Padding(10, 10, 10, 10)
                         })
            ' load controls in column 1 here
            layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The index refers to the row just added, so adding rows in a different order would
            ' put the labels in different rows.
            layout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                    .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                                    .WidthSizeType = SizeType.Percent,
                                                                    .Width = 100
                                                                })

            layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            layout(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                    .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                                    .WidthSizeType = SizeType.Percent,
                                                                    .Width = 100
            })

            'Setup Content Panel
            layout.Add(New ViewSection())
            ' Index 1 is the content section added on the previous line; with no HeightSizeType or
            ' Height set, its size is whatever ViewSection defaults to.
            layout(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            'Add Main Panel
            layout(1).ViewColumns(0).AddViewRow(
                New ViewRow With {
                .ViewCells = New List(Of ViewCell) From
                    {New ViewCell With {
                        .Control = GetMainPanel(),
                        .Padding = New Padding(5, 0, 5, 0)}
                    }
                }
                )

            Return New LayoutPanel(layout) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        'SAVES WRITING CONTROLS TO PANEL TO CONTROL NUMBER IDS AND ORDER OF CONTROLS
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            ' Top section height 78 equals two 29-high rows plus the column's 10 top and 10 bottom
            ' padding (58 + 20).
            Dim layout As New List(Of ViewSection) From {
                 New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 78}
             }

            'This panel has two sections. The top section is the screen specific content. The bottom has the save button.
            'Refer to the Fields.vb for control initialization.
            '****************************************************

            layout(0).AddViewColumn(New ViewColumn With {
                                        .WidthSizeType = SizeType.Absolute,
                                        .Width = 600,
                                        .Padding = New Padding(10, 10, 10, 10)
            })

            ' Each field row pairs a fixed 150-wide caption cell with a 100 percent text box cell
            ' in the 600-wide column. The 23-high text box plus 6 bottom padding makes exactly the
            ' 29-high row.
            layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                    .Control = _cfg.Fields.PurchaseOrderNoTextTextBox_Label,
                                                                    .WidthSizeType = SizeType.Absolute,
                                                                    .Width = 150,
                                                                    .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)
                                                                })
            layout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                    .Control = _cfg.Fields.PurchaseOrderNoTextTextBox,
                                                                    .WidthSizeType = SizeType.Percent,
                                                                    .Width = 100,
                                                                    .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)
                                                                })

            ' Same pattern as the order number row; it lands at index 1 by being the second row
            ' added.
            layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                    .Control = _cfg.Fields.SupplierNameTextBox_Label,
                                                                    .WidthSizeType = SizeType.Absolute,
                                                                    .Width = 150,
                                                                    .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)
                                                                })
            layout(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                    .Control = _cfg.Fields.SupplierNameTextBox,
                                                                    .WidthSizeType = SizeType.Percent,
                                                                    .Width = 100,
                                                                    .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)
                                                                })

            '****************************************************
            layout.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            ' Bottom section height 55 holds a 5-high separator row and a 40-high button row, plus
            ' this column's 10 bottom padding (5 + 40 + 10).
            layout(1).AddViewColumn(New ViewColumn With {
                                        .Padding = New Padding(5, 0, 5, 10)
                                   })
            'Add Separator Control


            layout(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            ' The separator is created inline and not stored in any field, so only the layout
            ' holds it.
            layout(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                    .Control = New RalnoRo.WinForms.Controls.Separators.Separator()
                                                                })
            layout(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})


            ' Add Save and Cancel Buttons
            layout(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            ' The row's cells are, in order, an empty cell with no control or size set, then
            ' Close, then Save. Close's 10 right padding spaces it from Save. The 10 top padding
            ' on each button cell leaves 30 of the 40-high row, enough for the 29-high buttons.
            layout(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                    .Control = _cfg.Fields.MainCancelButton,
                                                                    .WidthSizeType = SizeType.Absolute,
                                                                    .Width = 100,
                                                                    .Padding = New Padding(0, 10, 10, 0)
                                                                })
            layout(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                   .Control = _cfg.Fields.MainSaveButton,
                                                                   .WidthSizeType = SizeType.Absolute,
                                                                   .Width = 100,
                                                                   .Padding = New Padding(0, 10, 0, 0)
           })

            ' Returns a plain Panel without an Id, which CreateScreen places as the single control
            ' in the content cell with 5 padding at left and right.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(layout)
        End Function

    End Class
End Namespace
