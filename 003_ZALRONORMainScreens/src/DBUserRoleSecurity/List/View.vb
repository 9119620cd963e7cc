' Builds the layout for a list screen of user role security records as a tree of sections,
' columns, rows and cells, placing controls taken from the screen configuration's Fields.
' CreateScreen assembles a fixed-height header above a row holding three side-by-side columns: an
' expanded filter panel, a collapsed filter panel and a content column. The content column holds a
' tab dock with a "Grid" tab, built by GetGridPanel, and the expanded filter column nests the
' panel from GetFilterPanel. Initialise selects the "Grid" tab that CreateScreen adds, so it
' relies on CreateScreen having run first.
Imports ZALRONOR.Base
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels

Namespace DBUserRoleSecurity.List

#Region " Main Form Class Module "

  Public Class View

#Region " Declarations and Properties "

    ' Enums
#Region " Enums "
#End Region

    ' Constants
#Region " Constants "
#End Region

    ' Fields
#Region " Fields "

    ''' <summary>
    ''' Screen configuration
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

    ' Properties
#Region " Properties "
#End Region

#End Region

#Region " Construction "

    ''' <summary>
    ''' The configuration is stored without a check, so a Nothing value only fails later, when
    ''' Initialise or CreateScreen reads its Fields.
    ''' </summary>
    Sub New(config As Configuration)
      _cfg = config

    End Sub

#End Region ' Construction

#Region " Implementation "

    ''' <summary>
    ''' The tab is found by the name "Grid", which must match the name given to AddTabToTabDock in
    ''' CreateScreen; renaming one without the other breaks the selection.
    ''' </summary>
    Public Sub Initialise()
      _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

#End Region ' Implementation

#Region " Screen Creation "

    ''' <summary>
    ''' Sections, columns and rows are reached by position (for example
    ''' _sections(1).ViewColumns(2)), so each index refers to the item added just before it, and
    ''' reordering any Add call shifts every later index.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
      ' Since we are using Telerik Docking Framework, around the screen layout, it is acceptable to use the 
      ' _cfg.Fields.Tabs.TabDock.autosize and the _cfg.Fields.Tabs.TabDock.dockstyle for screen sizing, there is no need
      ' for a grid like usercontrol filling the available space. Once you change to a standard TabControl, you can use
      ' the grid usercontrol method
      ' Define Layout
      '1.0 Top Section
      '1.1  Expanded Filter Panel
      '1.2  Collapsed Filter Panel
      '1.3  Tabs

      Dim _sections As New List(Of ViewSection)

      ' 1.0 Top Section
      _sections.Add(New ViewSection With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 118})
      ' The header's three fixed rows total 32 + 32 + 29 = 93, and with the 10-pixel top and
      ' bottom padding that comes to 113, which fits inside the section's absolute height of 118.
      _sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
      _sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 32})
      ' The title cell is sized by percent while the user info cell in the same row is fixed at
      ' 300 wide.
      _sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})
      _sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 300})
      _sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 32})
      _sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})
      _sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
      ' This empty cell only fills the 29-high third row, leaving a blank band under the subtitle.
      _sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

      ' 1.1 Expanded Filter Panel
      _sections.Add(New ViewSection)
      ' This expanded column starts 215 wide while the collapsed column added below starts at
      ' width 0, so the screen opens with the full filter panel showing.
      _sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 215, .Padding = New System.Windows.Forms.Padding(5, 0, 0, 10)})
      ' In the top row, the filter label cell has no width setting and the collapse button is
      ' fixed at 30 wide.
      _sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Windows.Forms.Padding(0, 0, 2, 0), .HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel}, New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 30}}})
      ' This row has no fixed height and holds the nested filter panel under the FILTER_PANEL Id,
      ' while the rows around it have absolute heights.
      _sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetFilterPanel()}}})
      _sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
      ' The blank 10-wide cell keeps the Clear and Filter buttons apart.
      _sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Windows.Forms.Padding(5, 0, 10, 0), .HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 39, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton}, New ViewCell With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 10}, New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

      ' 1.2 Collapsed Filter Panel
      _sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Windows.Forms.Padding(5, 0, 2, 10), .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 0})
      ' The trailing empty cell after the 30-wide expand button takes up the rest of the row.
      _sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 30}, New ViewCell()}})
      ' The collapsed label sits in a 36-wide, 100-high cell, which is narrower than the 215 width
      ' of the expanded column.
      _sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 36}}})

      ' 1.3 Tabs
      _sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
      ' The grid tab is registered before the tab dock is placed in a cell on the next line, under
      ' the name that Initialise later selects.
      _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
      _sections(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})


      ' The two sections make up the whole screen panel, which is given the SCREEN_PANEL Id.
      Return New LayoutPanel(_sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Builds a single section that is 100 percent high, holding one 100 percent column and row, so
    ''' the grid is the only control in the tab.
    ''' </summary>
    Private Function GetGridPanel() As Panel

      Dim sections As New List(Of ViewSection)

      ' Section 1 (Grid)
      sections.Add(New ViewSection With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
      sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
      ' The 6-pixel bottom padding sits inside the column's own 10-pixel padding.
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})


      ' Auto-scroll is turned on with a minimum scroll size of 935 by 200.
      Return New Panel(sections) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Stacks a label, a 29-high combo box and a 12-high spacer for each of the two filters.
    ''' Together with the 20-pixel top padding, that comes to 20 + 23 + 29 + 12 + 23 + 29 + 12 = 148
    ''' fixed pixels before the final row.
    ''' </summary>
    Private Function GetFilterPanel() As Panel
      Dim sections As New List(Of ViewSection)

      ' Section 1 (Root Panel)
      sections.Add(New ViewSection With {.Padding = New Windows.Forms.Padding(0, 20, 0, 0)})
      sections(0).AddViewColumn(New ViewColumn With {.Padding = New Windows.Forms.Padding(0, 0, 5, 0)})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.UserRoleIDFilterComboBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.UserRoleIDFilterComboBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SecurityGroupIDFilterComboBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SecurityGroupIDFilterComboBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12})
      ' The last row is added with no height or cells, after the second spacer.
      sections(0).ViewColumns(0).AddRow()

      Return New Panel(sections, 169)
    End Function

#End Region

  End Class

#End Region ' Main Form Class

End Namespace
