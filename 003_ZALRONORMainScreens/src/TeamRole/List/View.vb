' Builds the team-role list screen from controls held in the configuration's Fields, and only
' places them. The layout has a fixed header band with title, user-info and subtitle labels. Below
' it, a content area holds the tab dock. CreateScreen builds the grid panel, with Cancel and Save
' buttons under the grid, and registers it as the "Grid" tab. Initialise selects that tab by the
' same name, so the two strings must stay in step.
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels


Namespace TeamRole.List

    Public Class View

#Region "Constructor"

        ''' <summary>
        ''' Shared screen configuration; its Fields supply every control placed by this class.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region "Presentation"

        ''' <summary>
        ''' Initialise the View
        ''' </summary>
        Public Sub Initialise()
            ' Selects the tab registered under "Grid" in CreateScreen; the business logic's
            ' keyboard and tab checks also compare against this name.
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub

#End Region

#Region "Public"

        ''' <summary>
        ''' Create a Screen Panel
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' Header section is a fixed 118 px tall and holds three fixed rows of 32, 32 and 29 px
            ' (93 px), inside a column padded 10 px on every side.
            Dim LayoutSections As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118}
            }

            LayoutSections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

            LayoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The title stretches across whatever width is left, while the user-info label keeps a
            ' fixed 300 px beside it.
            LayoutSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            LayoutSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
            LayoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            LayoutSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            LayoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Empty cell gives the third header row its 29 px height with no control in it.
            LayoutSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

            LayoutSections.Add(New ViewSection())
            LayoutSections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' The grid panel is added to the tab dock as "Grid" before TabDock is placed as the
            ' sole control of the content section below.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
            LayoutSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

            Return New LayoutPanel(LayoutSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        Private Function GetGridPanel() As Panels.Panel

            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            ' One full-size section with a 10 px padded column and a single full-height row that
            ' holds the grid.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})

            ' The 6 px bottom padding on the grid cell separates the grid from the button row
            ' beneath it.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Bottom Row with Save and Cancel Buttons
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})
            sections(1).AddViewColumn(New ViewColumn())
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            ' Empty leading cell comes before the two fixed 100 px buttons, so Cancel and then
            ' Save follow it in the row.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' With AutoScroll on, the panel shows scroll bars once its visible area is smaller
            ' than 1150 by 240 rather than squeezing the grid further.
            Return New Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 240), .AutoScroll = True}

        End Function

#End Region

    End Class

End Namespace
