' Builds the contact editor's screen as a layout tree of sections, columns, rows and cells,
' placing controls that the given Configuration supplies through its Fields. CreateScreen is the
' entry point: it makes a fixed-height header section with title and subtitle labels and a content
' section whose single cell holds the panel built by GetMainPanel. GetMainPanel lays out a
' labelled form section above a button bar section. Apart from one Separator and the control-less
' spacer cells, the View creates no controls; it only positions and sizes those held in the
' configuration.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports Padding = System.Windows.Forms.Padding


Namespace Contact.Editor
Public Class View

    ''' <summary>
    ''' Source of every field control placed on the screen; set once in the constructor and read on
    ''' each layout call.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The argument is stored without a check, so a Nothing configuration fails only later, when
    ''' CreateScreen or GetMainPanel reads _cfg.Fields.
    ''' </summary>
    Public Sub New(config As Configuration)

        _cfg = config

    End Sub

    ''' <summary>
    ''' Returns a two-section layout tagged with the SCREEN_PANEL id: a fixed 88-pixel header over a
    ''' content section that holds the whole editor form.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel


        ' The header height fits its contents: 10 top padding plus two 32-pixel rows plus 10
        ' bottom padding is 84, leaving 4 pixels spare within 88.
        Dim sections As New List(Of ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88}
        }

        '-----------------------------------------
        'Header Panel
        '-----------------------------------------

        sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

        ' Rows are addressed by position, so ViewRows(0) is the row added here; reordering or
        ' inserting AddViewRow calls changes which row later cells land in.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        '-----------------------------------------

        sections.Add(New ViewSection())

        ' No size settings are given here, unlike the 88-pixel header, so this section is sized by
        ' the library's defaults.
        sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        '-----------------------------------------
        'Screen Panel
        '-----------------------------------------
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                            New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                            }})



        ' The sections list is handed to the LayoutPanel, which is returned without further
        ' changes.
        Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Builds the form body: a 513-pixel section with one 550-pixel column of labelled rows, then a
    ''' 55-pixel section with a separator line and the Delete, Cancel and Save buttons.
    ''' </summary>
    Private Function GetMainPanel() As Panel

        ' 513 matches the rows exactly: twelve 29-pixel rows give 348, the 145-pixel notes row
        ' brings it to 493, and 10 pixels of padding above and below make 513.
        Dim sections As New List(Of ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 513}
            }

        '-----------------------------------------------------
        'Main Panel
        '-----------------------------------------------------

        sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 550, .Padding = New Padding(10, 10, 10, 10)})


        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        ' Every label cell is a fixed 150 pixels wide, which keeps the input controls in all rows
        ' starting at the same x-position; the 6-pixel bottom padding leaves 23 of the row's 29
        ' pixels for the control.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TitleIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        ' The three input cells in this row all have a percent width of 100, so they carry equal
        ' weight in sharing the 374 pixels left after the 150-pixel label and two 3-pixel spacers
        ' (530 - 156).
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TitleIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' A spacer cell with no control, giving a 3-pixel gap between the combo box and the first
        ' name box.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 3})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FirstNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 3})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LastNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PositionTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PositionTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DepartmentTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DepartmentTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HomePhoneTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HomePhoneTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.OfficePhoneTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.OfficePhoneTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MobilePhoneTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MobilePhoneTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FaxNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FaxNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EmailAddressTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EmailAddressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ShortAddressTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ShortAddressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' The fixed 37-pixel button cell, with 6 pixels of left padding as its gap, reduces the
        ' address text box's share to 530 - 150 - 37 = 343 pixels.
        sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Main_EditAddressButton, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})

        ' This row is 145 pixels tall rather than 29 to give the notes box room for several lines
        ' of text; it accounts for the 116 pixels above the twelve 29-pixel rows in the 513 total.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 145})

        sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        ' The three check box rows below keep the same 150-pixel label layout as the text rows, so
        ' their boxes line up with the inputs above.
        sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsKeyContactCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsKeyContactCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsPurchaseOrderContactCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsPurchaseOrderContactCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsActiveCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsActiveCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        '-----------------------------------------------------
        'Button Panel
        '-----------------------------------------------------

        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})

        ' The bottom padding of 10 plus the 5-pixel separator row and the 40-pixel button row add
        ' up to the section's 55 pixels.
        sections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})

        ' The separator cell has no size settings, so it spans the row and draws a line between
        ' the form and the buttons.
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separator()})

        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})

        ' An empty cell with default sizing ahead of the three fixed-width buttons; removing it
        ' changes where the buttons are placed in the row.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)

        ' The buttons run Delete, Cancel, Save from left to right, each 100 pixels wide; the
        ' 10-pixel top padding leaves 30 of the 40-pixel row for the button, and the 10-pixel
        ' right padding on Delete and Cancel forms the gaps between buttons.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        ' Save has no right padding, so it sits against the edge of the column's 5-pixel padding.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})


        ' The result is a plain Panel with no id, unlike the LayoutPanel from CreateScreen, and
        ' CreateScreen places it in its content cell with 5 pixels of horizontal padding.
        Return New Panel(sections)

    End Function

End Class
End Namespace
