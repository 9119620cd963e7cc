' Builds the layout tree for a location editor screen: a fixed-height header band with title and
' subtitle labels sits above a content area, which holds a form of labelled fields followed by a
' footer with Cancel and Save buttons. The field, label and button controls come from the
' Configuration given to the constructor, read through its Fields member; this class only places
' them into sections, columns, rows and cells. CreateScreen is the entry point and calls
' GetMainPanel to build the panel nested in its single content cell. Each row and cell is reached
' by index right after it is added, so the order of the add calls fixes both the indexes and the
' on-screen order.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants.View

Namespace Location.Editor

Public Class View

    ''' <summary>
    ''' Source of the field, label and button controls placed in the layout, read through its Fields
    ''' member; it is set once by the constructor and never replaced.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "Constructor"

    ''' <summary>
    ''' The config is stored without a check, so a Nothing value only fails later, when CreateScreen
    ''' or GetMainPanel first reads _cfg.Fields.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region "Screen Creation"

    ''' <summary>
    ''' The first section is fixed at 88 pixels, and the second is created with no size settings.
    ''' Worked numbers for the header: two 32-pixel rows give 64, and the column's 10-pixel top and
    ''' bottom padding adds 20, for 84, which fits inside the 88-pixel section.
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Dim sections = New List(Of Layout.Views.ViewSection) From {
            New Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 88}
            }

        'HeaderPanel
        sections(0).AddViewColumn(New Layout.Views.ViewColumn With {.Id = HEADER_PANEL, .BackColor = ApplicationColor, .ForeColor = ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        ' ViewRows(0) and ViewRows(1) exist only after their matching AddViewRow calls, so each
        ' row must be added before the line that indexes it.
        sections(0).ViewColumns(0).AddViewRow((New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32}))
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
        sections(0).ViewColumns(0).AddViewRow((New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32}))
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

        'Content
        sections.Add(New Layout.Views.ViewSection)
        ' The content column holds one row whose only cell wraps the panel built by GetMainPanel.
        ' That row fills ViewCells directly instead of calling AddViewRow and then adding cells.
        sections(1).AddViewColumn(New Layout.Views.ViewColumn With {.Id = CONTENT_PANEL})
        sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.ViewCells = New List(Of Layout.Views.ViewCell) From {
                                                                                New Layout.Views.ViewCell With {.Control = GetMainPanel, .Padding = New Padding(5, 0, 5, 0)}
                                                                                    }
                                                                                })

        ' The two sections become the screen's root LayoutPanel, tagged with SCREEN_PANEL; the
        ' second constructor argument is passed as Nothing.
        Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections, Nothing) With {.Id = SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Returns a panel with two sections: the form, fixed at 484 pixels tall, and a footer fixed at
    ''' 55 pixels.
    ''' </summary>
    Private Function GetMainPanel() As Layout.Panels.Panel

        Dim viewSections = New List(Of Layout.Views.ViewSection) From {
                New Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 484}
                }

        ' The form column is 600 pixels wide with 10 pixels of padding on every side. Its row
        ' heights exactly fill the section: eleven 29-pixel rows give 319, the 145-pixel notes row
        ' brings it to 464, and the 20 pixels of vertical padding make 484. Adding or resizing a
        ' row therefore means raising the section height to match.
        viewSections(0).AddViewColumn(New Layout.Views.ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
        viewSections(0).ViewColumns(0).AddViewRow((New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29}))
        ' Most rows follow this pattern: a 150-pixel label cell, then an editor cell set to 100
        ' percent that takes the width left in the row. Both cells carry 6 pixels of bottom
        ' padding.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.LocationNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.LocationNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow((New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29}))
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.Address1TextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.Address1TextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow((New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29}))
        ' Rows 2 and 3 start with an empty 150-pixel cell in place of a label, so the second and
        ' third address boxes line up under the first one and share its label.
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.Address2TextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow((New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29}))
        viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150})
        viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.Address3TextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow((New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29}))
        viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.TownTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.TownTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow((New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29}))
        viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.CountyTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.CountyTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow((New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29}))
        viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.PostcodeTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.PostcodeTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' The postcode row adds a third cell fixed at 50 pixels for the map button, with 6 pixels
        ' of left padding. The percent cell for the postcode box then fills what remains after the
        ' 150-pixel and 50-pixel cells.
        viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.Main_ExtPostcodeMapButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 50, .Padding = New Padding(6, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow((New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29}))
        viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.PhoneNoTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.PhoneNoTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow((New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29}))
        ' The spacer is 144 pixels rather than 150 because the button cell adds 6 pixels of left
        ' padding; 144 plus 6 gives 150, so the button's left edge lines up with the editor column
        ' above it.
        viewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 144})
        viewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.Main_EditAddressButton, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(6, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow((New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29}))
        viewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.DefaultStockLocationIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.DefaultStockLocationIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' The notes row is 145 pixels tall, the only row not set to 29, which leaves room for a
        ' taller notes box.
        viewSections(0).ViewColumns(0).AddViewRow((New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 145}))
        viewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow((New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29}))
        viewSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.IsActiveCheckBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.IsActiveCheckBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        'Footer
        viewSections.Add(New Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 55})
        ' Footer numbers: the 5-pixel separator row plus the 40-pixel button row give 45, and the
        ' column's 10-pixel bottom padding makes 55, the footer section's fixed height.
        viewSections(1).AddViewColumn(New Layout.Views.ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
        viewSections(1).ViewColumns(0).AddViewRow((New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 5}))
        ' The separator is created here, not taken from _cfg.Fields, so each call to GetMainPanel
        ' places a new separator instance.
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})
        viewSections(1).ViewColumns(0).AddViewRow((New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 40}))
        ' This cell has no control and no width setting, and it comes before the two 100-pixel
        ' buttons, so the buttons follow it in the row. Cancel's 10-pixel right padding keeps a
        ' gap between Cancel and Save.
        viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell)
        viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

        ' The two sections are wrapped in a plain Panel with both other constructor arguments
        ' passed as Nothing, unlike the LayoutPanel at the root, which carries an Id.
        Return New Layout.Panels.Panel(viewSections, Nothing, Nothing)
    End Function

#End Region

End Class

End Namespace
