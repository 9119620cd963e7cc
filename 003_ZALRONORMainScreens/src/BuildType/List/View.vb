' Builds the screen layout for the build type list: a coloured header band with title, user
' information and subtitle labels above a content area holding a tab dock. CreateScreen assembles
' nested sections, columns, rows and cells, while GetGridPanel produces the grid tab's panel,
' which is registered with the tab dock before the dock itself is placed in the content row. Every
' control comes from the shared configuration's Fields, so this class only arranges controls and
' creates none of its own. Initialise selects the "Grid" tab by the same name under which
' CreateScreen registered it.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Displays
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base.Filtering
Imports Layout = RalnoRo.WinForms.Layout

Namespace BuildType.List
''' <summary>
''' Layout builder for the list screen; it holds no state beyond the configuration it was given.
''' </summary>
Public Class View

    ''' <summary>
    ''' Shared configuration that supplies every control placed on the screen and the tab dock used
    ''' for the grid tab.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Selects the tab registered as "Grid" in CreateScreen, so the two names must stay identical.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ''' <summary>
    ''' Returns a two-section panel: a fixed-height header section followed by a content section
    ''' whose single cell holds the tab dock.
    ''' </summary>
    Public Function CreateScreen() As Layout.Panels.LayoutPanel

        ' HEADER SECTION

        Dim viewSections As New List(Of Layout.Views.ViewSection)

        ' The header section is fixed at 118 pixels. Its three rows total 32 + 32 + 29 = 93
        ' pixels, and with the column's 10-pixel top and bottom padding that comes to 113, which
        ' fits inside the section.
        viewSections.Add(New Layout.Views.ViewSection With {
                         .HeightSizeType = SizeType.Absolute,
                         .Height = 118
                         })

        ' The header column takes the application colour and foreground colour from MAINFORMSV, so
        ' it follows the main form's theme.
        viewSections(0).AddViewColumn(New Layout.Views.ViewColumn With {
                                      .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                      .BackColor = MAINFORMSV.ApplicationColor,
                                      .ForeColor = MAINFORMSV.ForeColor,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
        ' First header row: the title shares it with the user information label.
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                                                                       .HeightSizeType = SizeType.Absolute,
                                                                       .Height = 32
                                                                       })

        ' The title uses a percentage width, while the user information label beside it has a
        ' fixed width of 300 pixels.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                                                                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                                                                .WidthSizeType = SizeType.Percent,
                                                                                                .Width = 100
                                                                                                })
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                                                                .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                                                                                                .WidthSizeType = SizeType.Absolute,
                                                                                                .Width = 300
                                                                                                })

        ' Second header row, which holds only the subtitle at full percentage width.
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                                                                       .HeightSizeType = SizeType.Absolute,
                                                                       .Height = 32
                                                                       })

        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                                                                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                                                                .WidthSizeType = SizeType.Percent,
                                                                                                .Width = 100
                                                                                                })

        ' The third row is 29 pixels high and gets a cell with no control, so it only adds blank
        ' height to the header.
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                                                                       .HeightSizeType = SizeType.Absolute,
                                                                       .Height = 29
                                                                       })
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)


        ' CONTENT
        viewSections.Add(New Layout.Views.ViewSection())
        ' The content section has no explicit height, unlike the absolute-height header above it.
        viewSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                                                                      .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                                                                      })

        ' GetGridPanel is called here and its panel is registered as the "Grid" tab. This happens
        ' before the tab dock is placed in a cell below, so the dock already holds the tab when
        ' the layout is built.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)

        '//CONTENT_PANEL
        viewSections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                                                    .ViewCells = New List(Of Layout.Views.ViewCell) From {New Layout.Views.ViewCell With {
                                                                                                            .Control = _cfg.Fields.Tabs.TabDock
                                                                                                            }}
                                                 })


        ' The finished layout is tagged with the screen panel id, alongside the header and content
        ' ids used above.
        Return New Layout.Panels.LayoutPanel(viewSections) With {
            .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
        }

    End Function

    ''' <summary>
    ''' Builds the content of the grid tab: the grid fills a percentage-sized upper section, and a
    ''' fixed 35-pixel section below it holds the Cancel and Save buttons.
    ''' </summary>
    Private Function GetGridPanel() As Layout.Panels.Panel

        Dim viewSections As New List(Of Layout.Views.ViewSection)

        viewSections.Add(New Layout.Views.ViewSection With {
                         .HeightSizeType = SizeType.Percent,
                         .Height = 100
                         })

        ' 10-pixel padding on all sides frames the grid inside the tab.
        viewSections(0).AddViewColumn(New Layout.Views.ViewColumn With {
                                                 .WidthSizeType = SizeType.Percent,
                                                 .Width = 100,
                                                 .Padding = New Padding(10, 10, 10, 10)
                                                 })

        viewSections(0).ViewColumns(0).AddViewRow(
            New Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                    })

        ' A 6-pixel bottom padding keeps the grid clear of the button bar below.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New Layout.Views.ViewCell With {.Control = _cfg.Fields.Grid,
                                                     .WidthSizeType = SizeType.Percent,
                                                     .Width = 100,
                                                     .Padding = New Padding(0, 0, 0, 6)
                                                     })

        ' The button bar's height is absolute, so only the grid section above it grows or shrinks
        ' as the panel is resized.
        viewSections.Add(New Layout.Views.ViewSection With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 35
                        })

        ' A default column is used here; its single row is 30 pixels, inside the 35-pixel section.
        viewSections(1).AddViewColumn(New Layout.Views.ViewColumn())

        '//GRID_PANEL
        viewSections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 30
                                                    })

        ' An empty leading cell without a control comes before the two buttons, so Cancel and then
        ' Save follow it in that order.
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell)

        ' Cancel and Save each get a fixed width of 100 pixels, with 10 pixels of right padding
        ' between them.
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New Layout.Views.ViewCell With {
                                            .Control = _cfg.Fields.GridCancelButton,
                                            .WidthSizeType = SizeType.Absolute,
                                            .Width = 100,
                                            .Padding = New Padding(0, 0, 10, 0)
                                           })

        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
                                        New Layout.Views.ViewCell With {
                                            .Control = _cfg.Fields.GridSaveButton,
                                            .WidthSizeType = SizeType.Absolute,
                                            .Width = 100,
                                            .Padding = New Padding(0, 0, 10, 0)
                                           })

        ' AutoScroll is enabled with a minimum scroll size of 1150 by 240, so the panel offers
        ' scrolling when it is smaller than that area.
        Return New Layout.Panels.Panel(viewSections) With {.AutoScrollMinSize = New Size(1150, 240), .AutoScroll = True}


    End Function

End Class
End Namespace
