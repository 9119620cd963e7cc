Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls.Separators
Namespace Address.Editor
''' <summary>
''' Lays out the address dialog from the controls held in Fields: the header, one row a line of
''' the address (the postcode row with its map button), and the Delete, Cancel and Save buttons.
''' </summary>
Public Class View
    ''' <summary>
    ''' Every control that gets placed is read from this configuration's Fields, so Fields must
    ''' already hold its controls when CreateScreen runs.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub
    ''' <summary>
    ''' Builds two stacked sections: a fixed 88 px header, then a content section that wraps the
    ''' panel from GetMainPanel. Each call builds new sections around the same Fields controls.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        ' Holds two 32 px rows inside the header column's 10 px padding.
        Dim vs As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88}}

        'header panel
        vs(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        ' The title goes in row 0 and the subtitle in row 1, and each label spans the full width.
        vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        ' The content section is given no height settings, unlike the header.
        vs.Add(New ViewSection)
        vs(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        ' The main panel is padded 5 px on the left and right.
        vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

        Return New LayoutPanel(vs) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function
    ''' <summary>
    ''' Returns a panel with two sections: the 223 px block of address rows, then the 55 px button
    ''' block.
    ''' </summary>
    Private Function GetMainPanel() As Panel
        ' Seven 29 px rows plus 10 px top and bottom padding (7 × 29 + 20 = 223).
        Dim vs As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 223}}
        vs(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        With _cfg.Fields
            ' AddRow appends rows in call order, so this order is the on-screen order and it fixes
            ' each row's index.
            AddRow(vs(0).ViewColumns(0), .Address1TextBox_Label, .Address1TextBox)
            AddRow(vs(0).ViewColumns(0), .Address2TextBox_Label, .Address2TextBox)
            AddRow(vs(0).ViewColumns(0), .Address3TextBox_Label, .Address3TextBox)
            AddRow(vs(0).ViewColumns(0), .TownTextBox_Label, .TownTextBox)
            AddRow(vs(0).ViewColumns(0), .CountyTextBox_Label, .CountyTextBox)
            AddRow(vs(0).ViewColumns(0), .PostcodeTextBox_Label, .PostcodeTextBox)
            ' ViewRows(5) depends on the six AddRow calls above, which make Postcode the sixth row
            ' (index 5). Reordering them would put the map button on another row. It becomes a
            ' third, 100 px cell after the 120 px label and the text box.
            vs(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_ExtPostcodeMapButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(6, 0, 0, 6)})
            ' Country is the seventh and last row, which fills the 223 px height.
            AddRow(vs(0).ViewColumns(0), .CountryTextBox_Label, .CountryTextBox)
        End With

        ' Height 55 holds the 5 px separator row, the 40 px button row and the 10 px bottom
        ' padding. Delete stands on the left, Cancel and Save on the right.
        vs.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        ' The 10 px bottom padding, with the 5 px separator and 40 px button rows, accounts for
        ' the 55 px section height.
        vs(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})    'buttons
        vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        ' A new Separator is created on each call, so nothing is shared between screens.
        vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator()})
        vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        vs(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
        ' This empty cell has no width settings and sits between Delete and Cancel as the gap
        ' between them.
        vs(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
        ' The 10 px right padding spaces Cancel from Save.
        vs(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        vs(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

        Return New Panel(vs)

    End Function
    ''' <summary>A 29 px row: the label at a fixed 120 px, the text box in the rest.</summary>
    Private Sub AddRow(column As ViewColumn, label As Control, textBox As Control)
        ' Each row is a fixed 29 px. The row is added to the column before its cells are filled.
        Dim row As New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29}
        column.AddViewRow(row)
        ' Both cells get 6 px bottom padding, which keeps a gap between the rows.
        row.ViewCells.Add(New ViewCell With {.Control = label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
        row.ViewCells.Add(New ViewCell With {.Control = textBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    End Sub
End Class
End Namespace
