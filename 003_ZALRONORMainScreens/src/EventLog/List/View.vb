' Builds the event log list screen as a tree of layout sections, columns, rows and cells. Every
' control in it comes from the Fields of the Configuration passed to the constructor. CreateScreen
' puts a fixed-height header band above a band that holds an expanded filter column, a zero-width
' collapsed filter column and a content column. It calls GetFilterPanel for the stacked filter
' inputs and GetGridPanel for the grid, which it registers in the tab dock under the name "Grid".
' Initialise selects that tab by the same name, so the two "Grid" strings must match.
#Region "Imports"

Imports ZALRONOR.Main.Screens.EventLog.List.Configuration
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

#End Region

Namespace EventLog.List

  Public Class View

    ''' <summary>
    ''' Supplies every control placed on the screen, including the tab dock. All methods share it,
    ''' and being ReadOnly it is set only in the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "Constructors"

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

#End Region

#Region "View IScreen"

    ''' <summary>
    ''' Selects the grid tab by the key CreateScreen used when adding it; renaming one string
    ''' without the other puts the two out of step.
    ''' </summary>
    Public Sub Initialise()
      _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub


    ''' <summary>
    ''' Returns the whole screen as a LayoutPanel of two sections: section 0 is a 118-pixel header,
    ''' and section 1, given no size, holds the filter and content columns. Controls are taken from
    ''' _cfg.Fields, so each call places the same control instances again.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

      'Main Vertical Panel
      Dim sections = New List(Of ViewSection) From {
        New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}
      }

      'Add the Header Panel to the Screen (Filter)
      sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MainFormsV.ApplicationColor, .ForeColor = MainFormsV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
      ' Rows and cells are reached by index, which assumes each AddViewRow call appends in order.
      ' The three header rows are 32, 32 and 29 high, 93 in all, inside 10 pixels of padding top
      ' and bottom within the 118 section.
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
      ' The title cell takes the remaining width, while the user info label after it keeps a fixed
      ' 300 pixels.
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      ' An empty cell keeps the third 29-pixel row in place without any content.
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

      'Vertical Panel
      sections.Add(New ViewSection())


      ' Expanded filter column, fixed at 215 pixels wide; it and the collapsed column added at
      ' index 1 carry distinct Ids from the View constants.
      sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MainFormsV.ApplicationColor, .ForeColor = MainFormsV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
      'Header/Collapse/Expand
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
        New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})

      'Content Filter
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = GetFilterPanel()}}})

      ' The validation label gets its own 22-pixel row between the filter inputs and the buttons.
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
      ' The Clear and Filter buttons share one row, separated by an empty 10-pixel cell.
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
        New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
        New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})


      ' The collapsed column starts at an absolute width of 0, so at first only the expanded
      ' column shows. It holds the expand button and a 36-pixel-wide label in a 100-pixel row.
      sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MainFormsV.ApplicationColor, .ForeColor = MainFormsV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
      sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
        New ViewCell}})
      sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

      'Content Panel
      sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})      'Stretch to the bottom of the screen

      ' The grid panel is added as tab "Grid" before the TabDock is placed in the content column's
      ' single row; Initialise later selects it by this key.
      _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
      sections(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
          New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}
      }})

      ' The SCREEN_PANEL Id marks the outer panel that holds both sections.
      Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Wraps the grid in a single 100% section, column, row and cell, with 10 pixels of padding
    ''' around the column and 6 below the grid. The returned Panel has AutoScroll on with a 935 by
    ''' 200 minimum.
    ''' </summary>
    Private Function GetGridPanel() As Panel
      'Grid Panel
      Dim sectionsGrid = New List(Of ViewSection) From {
        New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
      }

      sectionsGrid(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
      sectionsGrid(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
      sectionsGrid(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      Return New Panel(sectionsGrid) With {.AutoScrollMinSize = New System.Drawing.Size(935, 200), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Stacks the filter inputs in one column as label rows of 23, input rows of 29 and spacer rows
    ''' of 12. The column sits under 20 pixels of top padding and has 5 of right padding.
    ''' </summary>
    Private Function GetFilterPanel() As Panel
      'Filter Panel
      Dim sectionsFilter = New List(Of ViewSection) From {
        New ViewSection With {.Padding = New Padding(0, 20, 0, 0)}
      }

      sectionsFilter(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})
      sectionsFilter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = _cfg.Fields.EventDateFilterDatePicker_Label}
      }})

      sectionsFilter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = _cfg.Fields.EventDateFilterDatePicker}
      }})

      'Spacer
      sectionsFilter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

      'Labels
      sectionsFilter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = _cfg.Fields.FilterEventStatusIDFilterComboBox_Label}
      }})

      sectionsFilter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = _cfg.Fields.FilterEventStatusIDFilterComboBox}
      }})

      'Spacer
      sectionsFilter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

      'Labels
      sectionsFilter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = _cfg.Fields.SchedulerIDFilterComboBox_Label}
      }})

      sectionsFilter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = _cfg.Fields.SchedulerIDFilterComboBox}
      }})

      'Spacer
      sectionsFilter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      sectionsFilter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = _cfg.Fields.ScheduleIDFilterComboBox_Label}
      }})

      sectionsFilter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = _cfg.Fields.ScheduleIDFilterComboBox}
      }})

      'Spacer
      sectionsFilter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      sectionsFilter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = _cfg.Fields.JobIDFilterComboBox_Label}
      }})
      sectionsFilter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = _cfg.Fields.JobIDFilterComboBox}
      }})
      sectionsFilter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

      ' The scheduled check box sits beside its label in one 29-pixel row, the box fixed at 13
      ' wide and the label taking the rest.
      sectionsFilter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = _cfg.Fields.IsScheduledFilterCheckBox_Label},
        New ViewCell With {.Control = _cfg.Fields.IsScheduledFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
      }})

      sectionsFilter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

      sectionsFilter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox_Label}
      }})
      sectionsFilter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
        New ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox}
      }})

      sectionsFilter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

      ' A final row is added after all the fixed rows, with no size given.
      sectionsFilter(0).ViewColumns(0).AddRow()
      ' The fixed rows above sum to 425: five label, input and spacer groups of 23+29+12=64 give
      ' 320, the check box row and its spacer add 41, and the search group adds 64. That matches
      ' the number passed here, so changing a row height or adding a row changes that sum.
      Return New Panel(sectionsFilter, 425)
    End Function

#End Region

  End Class

End Namespace
