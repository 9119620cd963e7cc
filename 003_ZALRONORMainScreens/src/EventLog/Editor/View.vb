Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls.Separators
Namespace EventLog.Editor
''' <summary>
''' Lays out the event log dialog from the controls held in Fields: the header, the status and job
''' rows, the notes box in the space left, and the Close button.
''' </summary>
Public Class View
  ''' <summary>
  ''' Holds the configuration whose Fields supply every control placed here except the separator,
  ''' which this class creates itself.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Cells read the Fields properties when CreateScreen runs, so the controls must be set before
  ''' then; a property that is still Nothing puts Nothing into its cell.
  ''' </summary>
  Public Sub New(config As Configuration)
    _cfg = config
  End Sub
  Public Function CreateScreen() As LayoutPanel

    ' The 88 header holds two 32 rows plus 10 padding top and bottom, 84 in all; unlike the list
    ' screen it has no user info label.
    Dim vs As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88}}

    'header panel
    vs(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
    vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
    vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
    vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
    vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

    ' Added with no height, so this content section takes whatever is left below the header.
    vs.Add(New ViewSection)
    vs(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
    ' The main panel is built here, with 5 padding on the left and right.
    vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

    ' The screen panel gets the shared SCREEN_PANEL id, as the list screen's does.
    Return New LayoutPanel(vs) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

  End Function
  Private Function GetMainPanel() As Panel
    ' 528 is the dialog's 705 less the 34 of its frame, the 88 header and the 55 buttons.
    Dim vs As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 528}}
    ' Rows of 29 + 29 + 450 give 508, and the column's 10 padding top and bottom brings that to
    ' exactly the 528 of the section.
    vs(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
    vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    ' Each row pairs a 120-wide label with a control on the remaining width; the 6 bottom padding
    ' leaves the control 23 of the 29 row.
    vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompositeEventStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
    vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompositeEventStatusNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobDisplayNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
    vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobDisplayNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    ' The notes box takes the height left: 528 less the two rows above and the padding.
    vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 450})
    vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
    vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

    ' The 55 is the 5 separator row plus the 40 button row plus the column's 10 bottom padding.
    vs.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
    vs(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})    'buttons
    vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
    vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator()})
    vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
    ' The empty cell comes before the fixed 100-wide Close button, placing the button after it
    ' towards the right of the row.
    vs(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
    ' The 10 top padding leaves the button 30 of its 40 row.
    vs(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

    Return New Panel(vs)

  End Function
End Class
End Namespace
