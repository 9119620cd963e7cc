' Lays out the product details screen as nested sections, columns, rows and cells that place
' controls already held in the configuration's Fields; no control is created here, only
' positioned. CreateScreen builds a fixed-height header and a content section whose single cell
' holds the tab dock. While doing so it calls GetMainPanel and GetProductOptionPanel and registers
' their panels as the "Main" and "ProductOption" tabs. Initialise selects "Main" by that same
' name, so it works on the tabs CreateScreen registers.
Namespace Product.Details

Public Class View

    ''' <summary>
    ''' Every control this class places comes from _cfg.Fields, so the view and any other holder of
    ''' the same configuration work on the same control instances.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' No null check is made, so a Nothing config only fails later with a NullReferenceException,
    ''' when Initialise or CreateScreen reads _cfg.Fields.
    ''' </summary>
    Public Sub New(config As Configuration)
        Me._cfg = config
    End Sub

    ''' <summary>
    ''' The tab name must match the string passed to AddTabToTabDock in CreateScreen; renaming one
    ''' without the other breaks the selection.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Main")
    End Sub

    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        ' The header's three rows take 32 + 32 + 29 = 93 px, and the column adds 10 px of padding
        ' above and below, giving 113 px, which fits inside this 118 px height.
        Dim s As New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 118}
        ' Sections are reached by position: c(0) is the header and c(1) the content added later,
        ' so inserting a section earlier would shift every index used below.
        Dim c As List(Of RalnoRo.WinForms.Layout.Views.ViewSection) = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)({s})
        c(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

        c(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
        ' As with WinForms SizeType, the 100 Percent title cell shares the width left after the
        ' 300 px absolute user-info cell, so the title grows and shrinks with the window while
        ' user info stays fixed.
        c(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
        c(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300})

        c(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
        c(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

        c(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        ' The three action buttons are 160, 160 and 198 px wide, each with 10 px right padding to
        ' space it from the next.
        c(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AddProductButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
        c(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DeleteButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
        c(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ViewSupplierProductButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 198, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
        ' This filler cell has no control and no sizing set; here it follows the buttons, whereas
        ' both tab footers put their filler before their buttons.
        c(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

        ' The content section is given no height type or height, unlike the header's fixed 118 px.
        c.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())
        c(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' Both tab panels are built and registered here, during screen construction, so the tab
        ' dock already holds them when it is placed in the cell below.
        _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
        _cfg.Fields.Tabs.AddTabToTabDock("ProductOption", GetProductOptionPanel())

        ' The whole content area is one row with one cell holding the tab dock control, so the
        ' dock alone occupies the content section.
        c(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell)() From {
                                       New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}
                                       }})

        ' The header and content columns and this panel are tagged with Ids from the library's
        ' View constants.
        Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(c) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Builds two sections: a form area taking 100% of the height and a 35 px footer holding Cancel
    ''' and Save. The form column has a fixed 600 px width; it is followed by an empty column that
    ''' takes up the rest.
    ''' </summary>
    Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        Dim c As List(Of RalnoRo.WinForms.Layout.Views.ViewSection) = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)()
        c.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
        c(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 600, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

        ' Each field row is 29 px with 6 px bottom padding in both cells for spacing. Labels are
        ' 150 px, so with 10 px column padding each side an editor gets about 600 − 20 − 150 = 430
        ' px.
        c(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        c(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProductNoTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        c(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProductNoTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

        c(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        c(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProductTypeIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        c(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProductTypeIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

        c(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        c(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProductNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        c(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProductNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

        ' Notes is the only Percent row in this column, so it takes whatever height is left after
        ' the eight 29 px rows (8 × 29 = 232 px) and lets the text box stretch vertically.
        c(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
        c(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        c(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

        c(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        c(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProductCodeTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        c(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProductCodeTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

        c(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        c(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsConsumableCheckBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        c(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsConsumableCheckBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

        c(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        c(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DefaultStockLocationIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        c(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DefaultStockLocationIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

        c(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        c(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TargetQtyTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        c(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TargetQtyTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

        c(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        c(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsActiveCheckBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        c(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsActiveCheckBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})


        ' This second column has one empty cell at 100% in both directions, leaving blank space to
        ' the right of the fixed 600 px form column.
        c(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
        c(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
        c(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

        ' The footer section is a fixed 35 px with a 30 px row, so the buttons keep their height
        ' when the form area above is resized.
        c.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})
        c(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn())
        c(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
        ' The leading empty cell comes before Cancel and Save, which are 100 px each with 10 px
        ' right padding.
        c(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())
        c(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
        c(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})

        ' Scrollbars appear once the panel is narrower than 1150 px or shorter than 447 px.
        ' Vertically, the eight fixed rows (232), column padding (20) and footer (35) use 287 px,
        ' so Notes keeps at least about 160 px before scrolling starts.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(c) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Same two-section pattern as GetMainPanel, but the upper section holds only the product
    ''' option grid, filling 100% of both width and height, above its own Cancel and Save footer.
    ''' </summary>
    Private Function GetProductOptionPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        Dim c As List(Of RalnoRo.WinForms.Layout.Views.ViewSection) = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)()
        c.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
        c(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
        c(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
        c(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProductOptionGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

        c.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})
        c(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn())
        c(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
        c(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())
        c(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProductOptionCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
        c(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProductOptionSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})

        ' The minimum height of 240 px, less the 35 px footer and 20 px column padding, leaves the
        ' grid about 185 px before scrolling; the 1150 px minimum width matches the main tab.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(c) With {.AutoScrollMinSize = New Size(1150, 240), .AutoScroll = True}
    End Function

End Class

End Namespace
