' Builds the product-type list screen as a layout tree of sections, columns, rows and cells, and
' places the controls held in the shared configuration's Fields into it. The constructor stores
' that configuration. CreateScreen assembles a fixed-height header section and a content section
' whose single cell holds the tab dock, after registering a "Grid" tab whose panel GetGridPanel
' builds. Initialise then selects that tab by the same name.
Namespace ProductType.List
Public Class View
    ''' <summary>
    ''' Every control placed by this view is read from _cfg.Fields; the view only creates layout
    ''' objects and empty spacer cells.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' The "Grid" literal here must stay identical to the tab name passed to AddTabToTabDock in
    ''' CreateScreen.
    ''' </summary>
    Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        ' The header's three absolute rows add up to 32 + 32 + 29 = 93 px inside this 118 px
        ' section, and the column adds 10 px padding on each side.
        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
            New RalnoRo.WinForms.Layout.Views.ViewSection With {
             .HeightSizeType = Windows.Forms.SizeType.Absolute,
             .Height = 118
         }
     }

        ' Rows are reached by index right after each AddViewRow call, so ViewRows(0), (1) and (2)
        ' depend on the rows being added in this order.
        With sections(0)
            .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
            .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
             })

            .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 32
            })

            .ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
             })

            ' The user-info label sits at a fixed 300 px beside the title cell, which is sized by
            ' percent instead.
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 300
             })

            .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
            })

            .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
             })

            .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })

            ' The third row gets an empty cell, so its 29 px stay blank below the subtitle.
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())
        End With

        ' The content section is created without any height settings, unlike the 118 px header.
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())

        With sections(1)
            .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
            .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
         })

            ' Each run of CreateScreen builds a new grid panel and calls AddTabToTabDock again;
            ' the dock is only placed in a cell after the tab has been added.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
            .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
             .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                 New RalnoRo.WinForms.Layout.Views.ViewCell With {
                 .Control = _cfg.Fields.Tabs.TabDock
                 }
             }
         })
        End With

        Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function


    ''' <summary>
    ''' Builds the "Grid" tab body: a section set to 100 percent height holding the grid, then a 35
    ''' px footer holding the buttons.
    ''' </summary>
    Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
            New RalnoRo.WinForms.Layout.Views.ViewSection With {
             .HeightSizeType = Windows.Forms.SizeType.Percent,
             .Height = 100
         }
     }

        With sections(0)
            .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
            .WidthSizeType = Windows.Forms.SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(10, 10, 10, 10)
         })

            .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })

            ' The 6 px bottom padding keeps the grid apart from the footer section below it.
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.Grid,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
        End With

        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {
         .HeightSizeType = Windows.Forms.SizeType.Absolute,
         .Height = 35
         })

        sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn())

        ' The 30 px row leaves 5 px of the 35 px footer section unused.
        sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 30
        })

        ' This empty cell comes first, so the Cancel and Save cells follow it in that
        ' left-to-right order, each 100 px wide with 10 px of right padding.
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
            .Control = _cfg.Fields.GridCancelButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 100,
            .Padding = New Padding(0, 0, 10, 0)
        })

        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
            .Control = _cfg.Fields.GridSaveButton,
            .WidthSizeType = Windows.Forms.SizeType.Absolute,
            .Width = 100,
            .Padding = New Padding(0, 0, 10, 0)
        })

        ' AutoScroll is enabled together with a minimum scroll size of 1150 by 240 px for this
        ' panel.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {
            .AutoScrollMinSize = New Size(1150, 240),
            .AutoScroll = True
        }

    End Function
End Class
End Namespace
