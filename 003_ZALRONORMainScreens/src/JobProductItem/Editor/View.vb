' Builds the job product item editor screen as nested layout sections. It places controls that
' already exist on the configuration's Fields object rather than creating them, apart from one
' separator. CreateScreen makes a fixed-height header with a title and subtitle, and a content
' area whose only cell holds the panel from GetMainPanel. That panel lays out two labelled input
' rows above a separator and a row of buttons. Rows, columns and cells are reached by position, so
' each Add has to happen before the index that reads it.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Namespace JobProductItem.Editor
Public Class View
    ''' <summary>
    ''' Supplies every control placed here, so both builder methods read the same Fields.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    Public Function CreateScreen() As LayoutPanel
        ' Section 0 is the header: its two 32-pixel rows total 64, and 10 pixels of padding top
        ' and bottom bring that to 84, within the 88 fixed height.
        Dim sections As New List(Of ViewSection) From {
            New ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 88
            }
        }
        ' The header column takes its colours from the MAINFORMSV settings rather than fixed
        ' values.
        sections(0).AddViewColumn(New ViewColumn With {
            .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
            .BackColor = MAINFORMSV.ApplicationColor,
            .ForeColor = MAINFORMSV.ForeColor,
            .Padding = New Padding(10,10,10,10)
        })
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 32
        })
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.HeaderPanelTitleLabel,
            .WidthSizeType = SizeType.Percent,
            .Width = 100
        })
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 32
        })
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
            .WidthSizeType = SizeType.Percent,
            .Width = 100
        })
        ' Unlike the header, the content section gets no size settings, so its size is left to the
        ' layout's defaults.
        sections.Add(New ViewSection)
        sections(1).AddViewColumn(New ViewColumn With {
            .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
        })
        ' GetMainPanel runs here while the cell list is built, so each CreateScreen call gets a
        ' new main panel, with 5 pixels of side padding.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
            .ViewCells = New List(Of ViewCell) From
            {New ViewCell With {
            .Control = GetMainPanel(),
                .Padding = New Padding(5,0,5,0)
        }}
        })
        Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        Private Function GetMainPanel() As Panels.Panel
            ' Section 0 holds the input rows: two 29-pixel rows total 58, and the column's 10
            ' pixels of top and bottom padding make that 78.
            Dim Sections As New List(Of ViewSection) From {
                New ViewSection With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 78
                }
            }
            Sections(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = SizeType.Absolute,
                .Width = 600,
                .Padding = New Padding(10, 10, 10, 10)
            })
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            ' Each input row pairs a fixed 150-wide label with its control, both cells keeping 6
            ' pixels of bottom padding inside the 29-pixel row.
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.ProductOptionIDComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.ProductOptionIDComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.ItemQtyTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.ItemQtyTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' Section 1 holds the separator and buttons: a 5-pixel row, a 40-pixel row and the
            ' column's 10 pixels of bottom padding add up to the 55 height.
            Sections.Add(New ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 55
            })
            Sections(1).AddViewColumn(New ViewColumn With {
                .Padding = New Padding(5, 0, 5, 10)
            })
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 5
            })
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = New Separators.Separator()
            })
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 40
            })
            ' This cell has no control or size; it comes before the buttons, so they fill the
            ' second to fourth cells of the row.
            Sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
            ' Buttons run Delete, Cancel, Save, each 100 wide with 10 pixels of top padding; only
            ' Save, the last, has no right padding.
            Sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.MainDeleteButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 10, 10, 0)
            })
            Sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.MainCancelButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 10, 10, 0)
            })
            Sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.MainSaveButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 10, 0, 0)
            })
            Dim ReturnForm As New Layout.Panels.Panel(Sections)
            Return ReturnForm
        End Function
    End Class
End Namespace
