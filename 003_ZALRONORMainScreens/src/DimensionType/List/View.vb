Imports RalnoRo
Imports RalnoRo.WinForms

Namespace DimensionType.List

    ''' <summary>
    ''' Builds the list screen layout: a fixed-height header section above a content section that
    ''' holds the tab dock with the grid tab.
    ''' </summary>
    Public Class View

#Region " PRIVATE FIELDS "

        Private ReadOnly _cfg As Configuration

#End Region

#Region " CONSTRUCTOR "

        ''' <summary>
        ''' The default constructor
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#End Region


#Region " INITIALISERS "

        ''' <summary>
        ''' The tab name "Grid" must match the name used in CreateScreen and the name KeyDown
        ''' checks, or no tab is selected and the shortcut keys do nothing.
        ''' </summary>
        Public Sub Initialise()
            ' We can perform any custom screen initialisation
            ' in here. If we are simply formatting the view
            ' then we should probably do this in the CreateScreen
            ' method. However, if the formatting is being driven
            ' by any field data (saved to database) then it is 
            ' best to apply the initialisation at the point
            ' where the form is refreshed. The form controls
            ' will be initialised with the field data so we can 
            ' perform checks here and amend the screen formatting
            ' based on the check results.

            ' Select grid tab by default
            _cfg.Fields.Tabs.SelectTab("Grid")

        End Sub

#End Region

#Region " Screen Sections "

        Public Function CreateScreen() As WinForms.Layout.Panels.LayoutPanel

            ' The header is fixed at 118 high. The three rows take 32 + 32 + 29 = 93, plus 10 top
            ' and 10 bottom padding, which makes 113.
            Dim sections As New List(Of Layout.Views.ViewSection) From {New Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}}

            With sections
                .Item(0).AddViewColumn(New Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
                .Item(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
                ' The title takes the remaining width, and the user info label keeps a fixed 300.
                .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
                .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
                .Item(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
                .Item(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
                .Item(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                ' An empty cell holds the 29-high third row open as spacing under the subtitle.
                .Item(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell())

                ' Sections are addressed by position below, so Item(0) is the header and Item(1)
                ' is the content. Inserting a section earlier shifts these indexes.
                .Add(New Layout.Views.ViewSection())
                .Item(1).AddViewColumn(New Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})


                ' The tab is registered as "Grid", the same name Initialise selects.
                _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
                ' Note we initially designed the screens to work with an editbar (i.e.save,  cancel and delete) buttons.
                ' However some screens have been refactored to replace the save button, but keep remaining buttons.
                ' in the editbar. Hence the panels are no longer a constant height and will expand as required
                .Item(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.ViewCells = New List(Of Layout.Views.ViewCell) From {New Layout.Views.ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})
            End With

            Return New Layout.Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}


        End Function

        Private Function GetGridPanel() As Layout.Panels.Panel

            Dim sections As New List(Of Layout.Views.ViewSection) From {New Layout.Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}}

            With sections
                .Item(0).AddViewColumn(New Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
                .Item(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
                ' The 6 bottom padding keeps the grid off the button strip below it.
                .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                ' The button strip is 35 high and holds a 30-high row.
                .Add(New Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
                .Item(1).AddViewColumn(New Layout.Views.ViewColumn())
                .Item(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
                ' The empty leading cell comes before the two 100-wide buttons, which follow it in
                ' the order cancel, then save.
                .Item(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell())
                .Item(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
                .Item(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            End With

            ' Once the panel is smaller than 1150 by 240, scrollbars appear instead of the grid
            ' and buttons being squeezed.
            Return New Layout.Panels.Panel(sections, Nothing, Nothing) With {.AutoScrollMinSize = New Size(1150, 240), .AutoScroll = True}
        End Function

#End Region

    End Class

End Namespace
