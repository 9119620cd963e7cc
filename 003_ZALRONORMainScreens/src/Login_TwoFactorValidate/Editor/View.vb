' Builds the nested layout for a two-factor validation screen: a coloured header with a title and
' subtitle above a content area holding the access-code form and its buttons. Layouts are trees of
' sections, columns, rows and cells, each sized in absolute pixels or percent. CreateScreen builds
' the outer tree and calls GetMainPanel for the inner form. Every control is read from the Fields
' of the Configuration given to the constructor at build time, so whatever Fields holds then is
' what gets placed.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels

Namespace Login_TwoFactorValidate.Editor

    Public Class View

        ''' <summary>
        ''' Held for the object's lifetime; both builder methods take their controls from it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Function CreateScreen() As LayoutPanel
            Dim screenPanelViews As New List(Of ViewSection)
            ' 88 px fits the header: two 32 px rows make 64, plus 10 px top and bottom column
            ' padding gives 84, leaving 4 px spare.
            screenPanelViews.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})

            screenPanelViews.Item(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            ' Rows are addressed by index after being added, so the order of AddViewRow calls
            ' decides that the title lands in ViewRows(0) and the subtitle in ViewRows(1).
            screenPanelViews.Item(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            screenPanelViews.Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            screenPanelViews.Item(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            screenPanelViews.Item(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' No height is set on this section, so its sizing is left to ViewSection's defaults.
            screenPanelViews.Add(New ViewSection)
            screenPanelViews.Item(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' GetMainPanel runs on every CreateScreen call, so each call nests a newly built inner
            ' panel around the same configured controls.
            screenPanelViews.Item(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})


            Return New LayoutPanel(screenPanelViews) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim screenPanelViews As New List(Of ViewSection)

            ' 78 px each: two 29 px rows make 58, plus 10 px top and bottom padding gives exactly
            ' 78.
            screenPanelViews.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 78})
            screenPanelViews.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 78})

            ' This fixed 600 px column equals the 350 px and 250 px columns of the next section
            ' combined, so the two sections line up.
            screenPanelViews.Item(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
            screenPanelViews.Item(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            screenPanelViews.Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TopText1_Label, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


            screenPanelViews.Item(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            screenPanelViews.Item(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TopText2_Label, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


            screenPanelViews.Item(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 350, .Padding = New Padding(10, 10, 10, 10)})
            screenPanelViews.Item(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The caption cell is pinned at 180 px and the text box gets the percent-sized share
            ' of the row; the trust-device row below repeats this split so captions align.
            screenPanelViews.Item(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AccessCodeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
            screenPanelViews.Item(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AccessCodeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            screenPanelViews.Item(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            screenPanelViews.Item(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsTrustDeviceCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
            screenPanelViews.Item(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsTrustDeviceCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' This column holds one row with an empty cell and no control, so it only reserves 250
            ' px beside the entry fields.
            screenPanelViews.Item(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 250, .Padding = New Padding(10, 10, 10, 10)})
            screenPanelViews.Item(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            screenPanelViews.Item(1).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            ' 55 px fits the button bar: a 5 px separator row plus a 40 px button row plus 10 px
            ' bottom padding.
            screenPanelViews.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            screenPanelViews.Item(2).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            screenPanelViews.Item(2).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            screenPanelViews.Item(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})
            screenPanelViews.Item(2).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' This leading cell has no control and no size set, and it comes before the two 100 px
            ' button cells, so the buttons follow it in the row.
            screenPanelViews.Item(2).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
            ' The 10 px right padding keeps Cancel apart from Save; the 10 px top padding on both
            ' buttons pushes them below the separator.
            screenPanelViews.Item(2).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            screenPanelViews.Item(2).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            ' Unlike CreateScreen, this returns a plain Panel with no Id, since it is only used as
            ' the control of a content cell.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(screenPanelViews)
        End Function

    End Class

End Namespace
