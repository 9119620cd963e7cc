' Builds the quote-to-job editor screen as a nested layout of sections, columns, rows and cells
' that hold controls taken from the configuration's Fields object. CreateScreen stacks a
' fixed-height header with a title and subtitle over a content section. It fills that content
' section with the panel from GetMainPanel, which lays out the job and start-date inputs above a
' separator and the cancel and save buttons. Rows and columns are reached by index, so the order
' of the AddViewColumn and AddViewRow calls decides which row each cell lands in.
Imports RalnoRo.WinForms.Controls.Separators
Imports ZALRONOR.Common.Constants
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace QuoteToJob.Editor
Public Class View
	''' <summary>
	''' Supplies the Fields controls that are placed into cells, and is held for the View's lifetime
	''' so both builders read the same controls.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	Sub New (ByVal config As Configuration) 
		_cfg = config
	End Sub


    Public Function CreateScreen () As LayoutPanel
        
        ' Sections are indexed by position below: index 0 is the header and index 1 the content,
        ' in the order they are added.
        Dim listOfSections As New List(Of ViewSection)
        
        '' Header
        listOfSections.Add (New ViewSection With 
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 88
            })

        ' The 10-pixel padding on every side plus two 32-high rows gives 10+32+32+10 = 84, which
        ' fits within the 88-pixel section height.
        listOfSections(0).AddViewColumn (New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        listOfSections(0).ViewColumns (0).AddViewRow (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ' ViewRows(0) is the row added on the line above, and the title cell takes 100 percent of
        ' that row's width.
        listOfSections(0).ViewColumns (0).ViewRows(0).ViewCells.Add (New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        listOfSections(0).ViewColumns (0).AddViewRow (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        listOfSections(0).ViewColumns (0).ViewRows(1).ViewCells.Add (New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
    
        ' This section is added without the height settings the header has, so its height comes
        ' from the ViewSection defaults.
        listOfSections.Add (New ViewSection)
        '' Main Panel
        listOfSections (1).AddViewColumn (New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        ' The content row holds a single cell whose control is the whole main panel. GetMainPanel
        ' is called here, so the inner layout is built again each time CreateScreen runs.
        listOfSections (1).ViewColumns (0).AddViewRow (New ViewRow With
            {.ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control     = GetMainPanel (), .Padding = New Padding(5, 0, 5, 0)}
            }
             })

        Return New LayoutPanel (listOfSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        

    End Function


    ''' <summary>
    ''' Builds the inputs section and the button section into a Panel that CreateScreen places in
    ''' its content cell.
    ''' </summary>
    Private Function GetMainPanel() As Panel

        Dim listOfSections As New List(Of ViewSection)
        
        listOfSections.Add(New ViewSection With
                {
                .HeightSizeType = SizeType.Absolute,
                .Height = 78
                })

        ' The column is fixed at 600 wide, and its 10-pixel top and bottom padding plus two
        ' 29-high rows gives 10+29+29+10 = 78, exactly the section height.
        listOfSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
        listOfSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        '' Job Row
        listOfSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobByUIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' Each label takes a fixed 100 pixels and each input takes 100 percent, which leaves the
        ' input the width remaining in the row after its label.
        listOfSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobByUIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        '' Start Date Row
        listOfSections (0).ViewColumns (0).AddViewRow (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' ViewRows(1) exists only because the AddViewRow call just above has run, so moving that
        ' call would point this line at a missing row.
        listOfSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StartDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        listOfSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StartDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        '' Button Panel
        listOfSections.Add(New ViewSection With
                {
                .HeightSizeType = SizeType.Absolute,
                .Height = 55
                })
        ' The 10-pixel bottom padding plus the 5-high separator row and the 40-high button row
        ' gives 10+5+40 = 55, the section height.
        listOfSections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
        listOfSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        listOfSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator()})
        listOfSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        ' This leading cell has no control and no width set, and sits ahead of the two 100-wide
        ' buttons in the same row.
        listOfSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
        listOfSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        ' Save comes after cancel, so the cancel cell's 10-pixel right padding forms the gap
        ' between the two buttons.
        listOfSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

        Return New Panel(listOfSections)

    End Function

End Class
End Namespace
