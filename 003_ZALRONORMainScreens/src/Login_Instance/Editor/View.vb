' Builds the layout tree for the login-instance editor screen out of the controls held in the
' configuration's Fields. CreateScreen stacks a fixed-height header showing a title and subtitle
' above a content section, and that content section holds the panel built by GetMainPanel.
' GetMainPanel lays out four label-and-input rows (instance, user name, password, version), then a
' separator and a Cancel/Save button row. Every level is nested as section, then column, then row,
' then cell.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace Login_Instance.Editor
Public Class View
    
    ''' <summary>
    ''' Source of every control placed on the screen. It is set once in the constructor, and both
    ''' layout methods read its Fields.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub
    
    Public Function CreateScreen() As LayoutPanel
        Dim sections As New List(Of ViewSection)
        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
        ' Rows are reached by position, so ViewRows(n) must match the order of the AddViewRow
        ' calls above it. Here the title row is index 0 and the subtitle row is index 1.
        sections(0).AddViewColumn(New ViewColumn With
                                      {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                       .BackColor = MAINFORMSV.ApplicationColor,
                                       .ForeColor = MAINFORMSV.ForeColor,
                                       .Padding = New Padding(10, 10, 10, 10)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        ' No height is given, so this section takes the ViewSection defaults rather than the fixed
        ' 88 pixels used for the header.
        sections.Add(New ViewSection)
        sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                    .ViewCells = New List(Of ViewCell) From {
                                        New ViewCell With {.Control = GetMainPanel, .Padding = New Padding(5, 0, 5, 0)}
                                    }})

        Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    Private Function GetMainPanel() As Panel
        Dim sections As New List(Of ViewSection)
        ' The 136-pixel height matches the content exactly: 10 pixels of padding at top and bottom
        ' leave 116, which is four 29-pixel rows.
        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 136})
        sections(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(10, 10, 10, 10), .WidthSizeType = SizeType.Absolute, .Width = 350})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' In every field row the label cell is a fixed 100 pixels and the input cell is sized by
        ' percent. Each cell's 6-pixel bottom padding spaces the rows apart.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AppInstanceComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AppInstanceComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
           
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UserNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UserNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PasswordNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PasswordNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.VersionTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.VersionTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


        ' The 55-pixel height also fits exactly: 10 pixels of bottom padding leave 45, which is
        ' the 5-pixel separator row plus the 40-pixel button row.
        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        sections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        ' This cell carries no control and no set size. It sits ahead of the two fixed 100-pixel
        ' buttons in the row.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
        ' The 10-pixel right padding keeps a gap between Cancel and Save. The top padding of 10 on
        ' both buttons leaves them 30 pixels of the 40-pixel row.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

        Return New Panel(sections)
    End Function
   

End Class
End Namespace
