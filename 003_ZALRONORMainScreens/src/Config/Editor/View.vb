' Builds the configuration editor screen as a tree of sections, columns, rows and cells, placing
' controls taken from the Configuration object's Fields. CreateScreen makes a fixed-height header
' section and a content section whose only cell holds the panel built by GetMainPanel. That panel
' holds two columns of label and input pairs above a section with a separator and the Cancel and
' Save buttons. The Configuration given to the constructor is the only shared state, and every
' call reads controls from it again. Apart from one separator and one empty cell, no controls are
' created here.
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views


Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports ZALRONOR.Common.Configuration
Imports ZALRONOR.Main.Views


Namespace Config.Editor

    ''' <summary>
    ''' Holds no layout between calls, so each CreateScreen call builds a new tree of layout objects
    ''' around whatever controls Fields exposes at that moment.
    ''' </summary>
    Public Class View


#Region "Fields"
        ''' <summary>
        ''' Set once in the constructor and read by both builder methods. The constructor does not
        ''' check it, so a Nothing config only fails at the first _cfg.Fields access inside
        ''' CreateScreen.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
#End Region

#Region "Constructor"
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
#End Region

#Region "Methods"

#Region "Create Screen"
        ''' <summary>
        ''' The header section is 88 high: two 32-pixel rows plus 10 pixels of padding above and
        ''' below come to 84, so both title rows fit. The content section is given no height of its
        ''' own.
        ''' </summary>
        Public Function CreateScreen() As Panels.LayoutPanel

            '----------------------------------------------------------------------------------------------------------------------------------------------------------------
            'LayoutPanel - A panel to lay controls out in columns & rows, with optional sizing, padding and margins.
            'ControlView - A panel row or column containing cells, with optional sizing, padding and margins.
            'ViewCell - A control with optional sizing, padding and margins.
            '----------------------------------------------------------------------------------------------------------------------------------------------------------------
            'Top View Section
            Dim topSec = _
                New ViewSection With _
                    {.HeightSizeType = SizeType.Absolute, _
                        .Height = 88}
            ' The header column carries the HEADER_PANEL id and takes its back and fore colours
            ' from MAINFORMSV, so the title labels sit on the application colour.
            topSec.AddViewColumn( _
                New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, _
                    .BackColor = MAINFORMSV.ApplicationColor, _
                    .ForeColor = MAINFORMSV.ForeColor, _
                    .Padding = New Padding(10, 10, 10, 10)})

            'Header Panel
            topSec.ViewColumns(0).AddViewRow( _
                New ViewRow With _
                    {.HeightSizeType = SizeType.Absolute, _
                     .Height = 32})
            ' ViewRows(0) depends on the row just added being first in the list. Adding another
            ' row before this one would put the title cell in the wrong row.
            topSec.ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, _
                        .WidthSizeType = SizeType.Percent, .Width = 100})

            topSec.ViewColumns(0).AddViewRow( _
                New ViewRow With _
                    {.HeightSizeType = SizeType.Absolute, _
                     .Height = 32})
            ' Index 1 is the second AddViewRow call above, so these two calls must stay in this
            ' order.
            topSec.ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, _
                        .WidthSizeType = SizeType.Percent, .Width = 100})

            'Main Section - Main Panel is embedded
            Dim mainSec = New ViewSection
            ' The content column is tagged CONTENT_PANEL and has no explicit size, so its height
            ' is whatever the header's 88 pixels leave under the library's sizing rules.
            mainSec.AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' The row is built inline by assigning its ViewCells list rather than adding cells
            ' afterwards. GetMainPanel runs here, so each screen gets a freshly assembled inner
            ' panel with 5 pixels of side padding.
            mainSec.ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

            'Final assembly def
            Dim views = New List(Of ViewSection) From {topSec, mainSec}


            'Finally output the assembled screen.
            Return New LayoutPanel(views) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

#End Region

#Region "Layout Panels"
        ''' <summary>
        ''' Basic layout with labels on left, inputs on right
        ''' </summary>
        ''' <returns>Panels.Panel</returns>
        ''' <remarks>
        ''' Panels.Panel - A panel to lay controls out in columns AND rows, with optional sizing, padding and margins.
        ''' ControlView - A panel row or column containing cells, with optional sizing, padding and margins.
        ''' ViewCell - A control with optional sizing, padding and margins.
        ''' </remarks>
        Private Function GetMainPanel() As Panels.Panel

            ' The height of 455 matches the taller column on the right: five rows of 87 make 435,
            ' plus 10 top and 10 bottom padding, for 455. The left column needs only 29 + 29 + 290
            ' + 20 = 368.
            Dim main = _
                New ViewSection With _
                    {.HeightSizeType = SizeType.Absolute, _
                     .Height = 455}

            'Email addresses
            main.AddViewColumn( _
                New ViewColumn With _
                    {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})

            ' Each left-hand row pairs a label cell of fixed width 150 with an input cell at
            ' Percent 100. Both cells have 6 pixels of bottom padding, which separates the rows
            ' inside the 29-pixel height.
            main.ViewColumns(0).AddViewRow( _
                New ViewRow With _
                    {.HeightSizeType = SizeType.Absolute, _
                     .Height = 29})
            main.ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TestEmailAddressTextBox_Label, _
                        .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            main.ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TestEmailAddressTextBox, _
                        .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            main.ViewColumns(0).AddViewRow( _
                New ViewRow With _
                    {.HeightSizeType = SizeType.Absolute, _
                     .Height = 29})
            ' This row is the second one added to column 0, so it is index 1. The CC address pair
            ' uses the same widths as the test address row.
            main.ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCEmailAddressTextBox_Label, _
                        .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            main.ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCEmailAddressTextBox, _
                        .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


            ' The signature row is ten times the height of the address rows, at 290 against 29,
            ' which gives the signature input most of the left column.
            main.ViewColumns(0).AddViewRow( _
                New ViewRow With _
                    {.HeightSizeType = SizeType.Absolute, _
                     .Height = 290})
            main.ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DefaultSignatureTextBox_Label, _
                        .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            main.ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DefaultSignatureTextBox, _
                        .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


            'Footer sections etc
            main.AddViewColumn( _
                New ViewColumn With _
                    {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})

            ' Column 1 repeats the label and input pattern, but with 130-pixel labels and 87-pixel
            ' rows. The 500-pixel width matches column 0.
            main.ViewColumns(1).AddViewRow( _
                New ViewRow With _
                    {.HeightSizeType = SizeType.Absolute, _
                     .Height = 87})
            main.ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompanyAddressDetailsTextBox_Label, _
                        .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
            main.ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompanyAddressDetailsTextBox, _
                        .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            main.ViewColumns(1).AddViewRow( _
                New ViewRow With _
                    {.HeightSizeType = SizeType.Absolute, _
                     .Height = 87})
            main.ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompanyContactDetailsTextBox_Label, _
                        .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
            main.ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompanyContactDetailsTextBox, _
                        .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            main.ViewColumns(1).AddViewRow( _
                New ViewRow With _
                    {.HeightSizeType = SizeType.Absolute, _
                     .Height = 87})
            main.ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompanyFooterTextBox_Label, _
                        .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
            main.ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompanyFooterTextBox, _
                        .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            main.ViewColumns(1).AddViewRow( _
                New ViewRow With _
                    {.HeightSizeType = SizeType.Absolute, _
                     .Height = 87})
            main.ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobFooterTextTextBox_Label, _
                        .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
            main.ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobFooterTextTextBox, _
                        .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The fifth row, at index 4, is the last one. It brings column 1 to exactly the 455
            ' set on the section, so adding a row here would need that height raised.
            main.ViewColumns(1).AddViewRow( _
                New ViewRow With _
                    {.HeightSizeType = SizeType.Absolute, _
                     .Height = 87})
            main.ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.QuoteFooterTextTextBox_Label, _
                        .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
            main.ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.QuoteFooterTextTextBox, _
                        .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


            'Buttons section
            Dim buttons = _
                New ViewSection With _
                    {.HeightSizeType = SizeType.Absolute, _
                     .Height = 55}

            'Next column will be cancels and saves
            buttons.AddViewColumn( _
                New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
            ' The button section is 55 high: the 5-pixel separator row, the 40-pixel button row
            ' and 10 pixels of bottom padding add up to 55 exactly.
            buttons.ViewColumns(0).AddViewRow( _
                New ViewRow With _
                    {.HeightSizeType = SizeType.Absolute, _
                     .Height = 5})
            ' The separator is created here rather than taken from Fields, so each build gets its
            ' own instance.
            buttons.ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})

            'Cancels & saves
            buttons.ViewColumns(0).AddViewRow( _
                New ViewRow With _
                    {.HeightSizeType = SizeType.Absolute, _
                     .Height = 40})
            ' This cell has no control and no size settings. It takes the first position in the
            ' row, so Cancel and Save follow it.
            buttons.ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
            ' The right padding of 10 separates Cancel from Save. The top padding of 10 applies
            ' inside the 40-pixel row for both buttons.
            buttons.ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, _
                    .WidthSizeType = SizeType.Absolute, .Width = 100, _
                    .Padding = New Padding(0, 10, 10, 0)})
            buttons.ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, _
                    .WidthSizeType = SizeType.Absolute, .Width = 100, _
                    .Padding = New Padding(0, 10, 0, 0)})

            ' List order decides vertical order, so the fields section comes before the buttons.
            Dim sections = New List(Of ViewSection) From {main, buttons}

            ' This returns a plain Panels.Panel rather than a LayoutPanel with an id, because
            ' CreateScreen embeds it in a cell of the content section.
            Return New Panels.Panel(sections)

        End Function
#End Region

#End Region

    End Class
End Namespace
