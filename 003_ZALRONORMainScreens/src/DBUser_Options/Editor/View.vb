' Builds the layout tree for the user-options editor from the controls in the configuration's
' Fields. CreateScreen makes a two-section screen: a fixed-height header with the title and
' subtitle, and a content section holding the panel that GetMainPanel returns. GetMainPanel lays
' out two checkbox rows, then a footer with a separator and the Close and Save buttons. Rows and
' cells are reached by index straight after they are added, so the order of the AddViewRow and
' ViewCells.Add calls decides where each control lands.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Views

Namespace DBUser_Options.Editor
'--------------------------------------------------------------------------------------------------------------------
Public Class View

    ''' <summary>
    ''' Its Fields must already hold the created controls before CreateScreen runs, because every
    ''' cell reads its control from there.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        ' The header is 32 + 32 + 24 = 88 high. That is two 32-high rows for the title and
        ' subtitle, plus 24, which covers the column's 10 top and 10 bottom padding.
        Dim sections As New List(Of ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 32 + 32 + 24}
        }

        With sections
            .Item(0).AddViewColumn(
                New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                     .BackColor = MAINFORMSV.ApplicationColor,
                                     .ForeColor = MAINFORMSV.ForeColor,
                                     .Padding = New Padding(10, 10, 10, 10)})

            .Item(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            .Item(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            .Item(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' The content section is added with no height type or height, unlike the fixed header
            ' above it.
            .Add(New ViewSection)
            .Item(1).AddViewColumn(
                New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' This row's cell list is replaced outright rather than filled with Add. GetMainPanel
            ' is therefore called once, while the screen is built.
            Dim contentRow = New ViewRow
            contentRow.ViewCells = New List(Of ViewCell) From {
                New ViewCell With {
                    .Control = GetMainPanel(),
                    .Padding = New Padding(5, 0, 5, 0)
                }
            }
            .Item(1).ViewColumns(0).AddViewRow(contentRow)
        End With

        Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    Private Function GetMainPanel() As Panels.Panel
        ' The section is 78 high: two 29-high checkbox rows (58) plus the column's 10 top and 10
        ' bottom padding (20).
        Dim sections = New List(Of ViewSection) From {
            New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 78}
        }

        With sections
            .Item(0).AddViewColumn(
                New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 300, .Padding = New Padding(10, 10, 10, 10)})

            .Item(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The left-menu option comes first here and the filter-panel option second. This is
            ' the reverse of the order in which Fields creates them.
            .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsAutoCollapseLeftMenuCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})

            .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsAutoCollapseLeftMenuCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            .Item(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            .Item(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsAutoCollapseFilterPanelCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
            .Item(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsAutoCollapseFilterPanelCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The footer is 23 + 32 = 55 high: the 5-high separator row and the 40-high button row
            ' (45), plus the column's 10 bottom padding.
            .Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 23 + 32})
            .Item(1).AddViewColumn(
                New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

            .Item(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            .Item(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separators.Separator()})

            .Item(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty cell with no size set comes before the two 100-wide button cells.
            .Item(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            ' Close has a 10 right padding that separates it from Save. Both buttons have a 10 top
            ' padding inside the 40-high row.
            .Item(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            .Item(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
        End With

        Return New Panels.Panel(sections, Nothing, Nothing)
    End Function


End Class
'--------------------------------------------------------------------------------------------------------------------
End Namespace
