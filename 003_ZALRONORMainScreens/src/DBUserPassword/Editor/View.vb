' Builds the layout for a screen with a user name, the current password, a new password and its
' confirmation, plus Cancel and Save buttons. CreateScreen stacks a fixed-height header holding a
' title and subtitle above a content section, and places inside that section the panel that
' GetMainPanel assembles. Both methods describe the layout as nested ViewSection, ViewColumn,
' ViewRow and ViewCell objects and pass the list to a panel constructor. Labels, inputs and
' buttons are read from the configuration's Fields, so they must exist before CreateScreen is
' called.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Namespace DBUserPassword.Editor
Public Class View
    Private ReadOnly _cfg As Configuration
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub
    Public Function CreateScreen() As LayoutPanel

        ' The header height of 88 fits its contents: 10 top padding + two 32-high rows + 10 bottom
        ' padding = 84.
        Dim vs As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88}}

        'header panel
        vs(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        ' Rows are fetched back by position, so ViewRows(0) and ViewRows(1) depend on the order of
        ' the AddViewRow calls; inserting a row means renumbering the indexes after it.
        vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})


        ' Unlike the header, the content section gets no height setting; it holds the main panel
        ' with padding of 5 on the left and right.
        vs.Add(New ViewSection)
        vs(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

        Return New LayoutPanel(vs) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function
    Private Function GetMainPanel() As Panel
        ' The 136 height equals four 29-high field rows plus the column's 10 top and 10 bottom
        ' padding: 4 × 29 + 20 = 136, so a fifth row would need 165 to fit the same way.
        Dim vs As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 136}}
        vs(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(10, 10, 10, 10)})
        vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Each field row pairs a 180-wide label with its text box at 100 percent width, and the
        ' bottom padding of 6 separates consecutive rows.
        vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UserNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
        vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UserNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Enter_Current_PasswordTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
        vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Enter_Current_PasswordTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UserPasswordTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
        vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UserPasswordTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        vs(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Confirm_New_PasswordTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
        vs(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Confirm_New_PasswordTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})



        ' The button section height of 55 = 5-high separator row + 40-high button row + the
        ' column's 10 bottom padding.
        vs.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        vs(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})    'buttons
        vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator()})
        vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        ' The first cell has no control and sits ahead of the two 100-wide buttons; Cancel's right
        ' padding of 10 leaves a gap before Save, which comes last in the row.
        vs(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
        vs(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        vs(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

        Return New Panel(vs)

    End Function
End Class
End Namespace
