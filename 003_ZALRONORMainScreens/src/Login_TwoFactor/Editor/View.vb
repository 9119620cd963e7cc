' Builds the two-factor editor's screen as nested ViewSection, ViewColumn, ViewRow and ViewCell
' lists, placing controls taken from the supplied Configuration's Fields rather than creating
' them. CreateScreen makes an 88-pixel header section with title and subtitle rows, then a content
' section whose single cell holds the panel returned by GetMainPanel. GetMainPanel stacks a
' 78-pixel input section, holding the top text and then a label beside the combo box, above a
' 55-pixel footer with a separator and the cancel and save buttons. The Fields controls are read
' while the layout is built, so they must already exist when CreateScreen is called.
Imports System.Collections.Generic
Imports ZALRONOR.Main.Screens.Login_TwoFactor.Editor
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace Login_TwoFactor.Editor
    Public Class View
        ''' <summary>
        ''' Source of every field control placed in the layout; assigned once in the constructor and
        ''' never replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        Public Function CreateScreen() As LayoutPanel
            ' The header section is fixed at 88 pixels and holds two 32-pixel rows inside 10-pixel
            ' padding on each side.
            Dim pnl As New List(Of ViewSection) From {
                                                    New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 88}
                                                  }
            '		Line 1   : Main Title Bar
            '__________________________________________
            '		Line 1   : Title Text
            '		Line 2   : Sub Title
            '__________________________________________
            '		Line 1   : Content Panel
            With pnl(0)
                .AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
                ' Rows are addressed as ViewRows(0) and ViewRows(1) right after being added, so
                ' each AddViewRow must come before the cell added to that row.
                .ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
                .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
                .ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            End With
            ' The content section gets no height settings, unlike the fixed-height header above
            ' it.
            pnl.Add(New ViewSection())
            With pnl(1)
                .AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
                ' The main panel is wrapped in a single cell with 5 pixels of padding on the left
                ' and right.
                .ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})
            End With
            ' The outer panel is tagged with SCREEN_PANEL, while the header and content columns
            ' carry HEADER_PANEL and CONTENT_PANEL ids.
            Return New LayoutPanel(pnl, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        Private Function GetMainPanel() As Panel
            Dim pnl As New List(Of ViewSection) From {
                                                      New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 78}
                                                     }

            With pnl(0)
                ' The input column is fixed at 510 pixels wide, so the label and combo box below
                ' share that width.
                .AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 510, .Padding = New Padding(10, 10, 10, 10)})
                .ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TopText_Label, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                ' The label takes a fixed 370 pixels, and the combo box, added next in the same
                ' row, is set to 100 percent width.
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TwoFactorTypeIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 370, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TwoFactorTypeIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            End With
            pnl.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 55})
            With pnl(1)
                .AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
                .ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 5})
                ' A 5-pixel row holds only a separator line between the inputs and the buttons.
                .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator()})
                .ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 40})
                ' This cell has no control or width and is added first, so the two fixed 100-pixel
                ' buttons come after it in the row.
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
                ' The right padding of 10 spaces the cancel button apart from the save button that
                ' follows it.
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
            End With
            ' Unlike CreateScreen, this returns a plain Panel built from the two sections with no
            ' id set.
            Return New Panel(pnl, Nothing, Nothing)
        End Function
    End Class
End Namespace
