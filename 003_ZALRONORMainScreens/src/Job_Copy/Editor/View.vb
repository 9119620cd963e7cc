' Builds the Job_Copy editor's screen as nested lists of sections, columns, rows and cells, which
' the RalnoRo layout classes turn into panels. CreateScreen puts a fixed-height header with title
' and subtitle labels above a content section. That section's single cell holds the panel from
' GetMainPanel, which stacks three label-and-combo-box rows over a separator and a Cancel/Save
' button row. Every control comes from the Fields of the Configuration given to the constructor,
' so those fields must hold the controls before CreateScreen runs.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Helpers.ControlGenerators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Namespace Job_Copy.Editor
    Public Class View

        ''' <summary>
        ''' Read only to reach its Fields; View never replaces or changes it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Each call builds new section, column, row and cell objects and a new main panel, but
        ''' places the same controls taken from _cfg.Fields.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            Dim sectionList As New List(Of ViewSection) From
            {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88}
            }
            'header panel
            sectionList(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

            ' Rows are then reached by index, which relies on AddViewRow appending in order, so
            ' inserting or moving a row means renumbering every ViewRows index after it. The two
            ' 32-pixel rows take 64 of the header section's 88 pixels.
            sectionList(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sectionList(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sectionList(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            '---------------------------------------------------------------------------------------------------------------
            sectionList.Add(New ViewSection)
            'first column
            sectionList(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' This section, column and row get no size settings, so their size is whatever the
            ' layout classes give by default.
            sectionList(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells =
                New List(Of ViewCell) From
                {
                    New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                }
                       })
            '---------------------------------------------------------------------------------------------------------------

            Return New LayoutPanel(sectionList) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

#Region "Main Panel View"

        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            ' 55 + 52 = 107 pixels, which matches the three 29-pixel rows (87) plus the column's
            ' 10-pixel top and bottom padding (20).
            Dim sections As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55 + 52}}

            sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Each of the three rows pairs a fixed 80-pixel label with a percent-sized combo box,
            ' and the 6-pixel bottom padding on both cells spaces the rows apart.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientContactIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientContactIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobByUIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobByUIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The 55-pixel height equals the 5-pixel separator row, the 40-pixel button row and
            ' the column's 10-pixel bottom padding.
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            sections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' This empty cell has no width settings and comes first, so the two fixed 100-pixel
            ' buttons follow it, Cancel to the left of Save. The extra 10-pixel right padding on
            ' Cancel sets the gap between them.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            '---------------------------------------------------------------------------------------------------------------
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections)
        End Function

#End Region


    End Class
End Namespace
