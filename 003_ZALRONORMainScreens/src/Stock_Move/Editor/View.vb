' Builds the stock move editor screen as nested sections, columns, rows and cells. CreateScreen
' makes two sections: a fixed 88 px header holding the title and subtitle labels, and a body whose
' single cell holds the panel from GetMainPanel. That panel has a 600 px wide form of six label
' and input rows, then a separator and a row with the Cancel and Save buttons. Every label, input
' and button comes from _cfg.Fields, so the Configuration must already hold those controls when
' CreateScreen runs. Only the Separator is created here.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms

Namespace Stock_Move.Editor
    Public Class View

        ''' <summary>
        ''' This is the source of every control placed on the screen; the layout reads _cfg.Fields
        ''' and creates no input controls of its own.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)

            _cfg = config

        End Sub

        ''' <summary>
        ''' Returns the outer layout, where section 0 is the header and section 1 the body.
        ''' Sections, columns and rows are reached by position, so each AddViewColumn or AddViewRow
        ''' must run before the index that refers to it.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            Dim screenSections As New List(Of ViewSection)

            ' ''''''' ****************************************************************************************************************************************
            ' ''''''' ******************************************************** Header ************************************************************************
            ' ''''''' ****************************************************************************************************************************************
            screenSections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88})
            ' The header column takes its colors from MAINFORMSV. Its 10 px padding on every side
            ' surrounds two 32 px rows, one for the title and one for the subtitle.
            screenSections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' This is the second row, hence ViewRows(1) below; inserting a row above it would
            ' shift that index.
            screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            screenSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            '' ----------------   End Header Section -----------------------


            ' ''''''' ****************************************************************************************************************************************
            ' ''''''' ******************************************************** Body *************************************************************************
            ' ''''''' ****************************************************************************************************************************************
            screenSections.Add(New ViewSection)
            ' The body section is added with no height settings, so its size comes from
            ' ViewSection defaults instead of an absolute value like the header's.
            screenSections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' The row is built with its cell list in one initializer, instead of AddViewRow
            ' followed by ViewCells.Add. Its only cell hosts the main panel with 5 px padding on
            ' the left and right.
            screenSections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

            ' ''''''' ****************************************************************************************************************************************
            ' ''''''' ******************************************************* Screen Section ******************************************************************
            ' '''''''' ****************************************************************************************************************************************
            Return New LayoutPanel(screenSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Builds a new Panel on each call, with a form section and a button section beneath it.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            Dim mainPanelSections As New List(Of ViewSection)

            ' 194 px fits the form exactly: six rows of 29 px give 174, and the column's 10 px top
            ' and bottom padding bring it to 194. Adding a row means raising this height by 29.
            mainPanelSections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 194})
            mainPanelSections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
            mainPanelSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Each row pairs a 150 px label cell with an input cell set to 100 percent width. The
            ' 6 px bottom padding leaves each control 23 px of its 29 px row.
            mainPanelSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProductNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})

            mainPanelSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProductNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            mainPanelSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            mainPanelSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProductOptionNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            mainPanelSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProductOptionNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            mainPanelSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            mainPanelSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            mainPanelSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            mainPanelSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            mainPanelSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            mainPanelSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            mainPanelSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            mainPanelSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ToStockLocationIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            mainPanelSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ToStockLocationIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            mainPanelSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            mainPanelSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            mainPanelSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockQtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' 55 px is the 5 px separator row plus the 40 px button row plus the column's 10 px
            ' bottom padding.
            mainPanelSections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            mainPanelSections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            mainPanelSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            mainPanelSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separator()})
            mainPanelSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty cell with no size settings comes first, ahead of the two 100 px button
            ' cells.
            mainPanelSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
            ' Cancel's 10 px right padding keeps it apart from Save, and both buttons get 10 px
            ' top padding inside the 40 px row.
            mainPanelSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            mainPanelSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
            Return New Panel(mainPanelSections)

        End Function
    End Class
End Namespace
