' Builds the layout of a product selection details screen from layout-library sections, columns,
' rows and cells, and places controls taken from the shared Configuration's Fields. The view
' creates no controls of its own; it only arranges them. CreateScreen makes a fixed-height header
' and a content area that holds the tab dock. It registers two tabs whose panels come from
' GetMainPanel and GetProductSelectionItemPanel. Initialise selects the "Main" tab, which
' CreateScreen adds to the dock, so it depends on CreateScreen having run first.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace ProductSelection.Details

Public Class View

    ''' <summary>
    ''' Set once in the constructor and read by every method; its Fields property supplies each
    ''' control placed on the screen.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The value is stored without a null check, so a null configuration only fails later, when
    ''' Initialise or CreateScreen reads Fields.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    Public Sub Initialise()
        With _cfg
            ' The "Main" key must match the name passed to AddTabToTabDock in CreateScreen;
            ' renaming only one of them breaks the selection.
            .Fields.Tabs.SelectTab("Main")
        End With
    End Sub

#Region "Screen Panel"

    ''' <summary>
    ''' The header section is 118 pixels high. Its three rows (32 + 32 + 29 = 93) plus 10 pixels of
    ''' top and bottom column padding come to 113, so they fit inside it.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        Dim viewSections As New List(Of ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}
            }
        '## HEADER PANEL
        viewSections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        ' First header row: the title cell is sized in percent and the user info cell is fixed at
        ' 300, so the title takes whatever width the fixed cell leaves.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Three action buttons, each 160 wide, with 10 pixels of right padding that acts as the
        ' gap between them.
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddProductSelectionButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EditProductSelectionCopyButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        '## CONTENT
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())
        ' The content section is added with default sizing and takes its column Id from the
        ' library's CONTENT_PANEL constant.
        viewSections.Add(New ViewSection())
        viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' GetMainPanel and GetProductSelectionItemPanel run here, so the tab panels are rebuilt
        ' each time CreateScreen is called. The tabs are added before the TabDock is placed in the
        ' layout below.
        _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)
        _cfg.Fields.Tabs.AddTabToTabDock("ProductSelectionItem", GetProductSelectionItemPanel)
        ' This row is built with an object initializer rather than AddViewRow, and its single cell
        ' carries the whole tab dock.
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                                                                       New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
                                                                       }})

        Return New LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    '## Configure Main Tab
    Private Function GetMainPanel() As Panel

        ' Two sections: a full-height form area, then a 35-pixel button bar added later. The form
        ' column is 600 wide with 10 padding each side and 150-wide label cells. That leaves 600 −
        ' 20 − 150 = 430 for each percent-sized input.
        Dim viewSections As New List(Of ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

        viewSections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})

        ' Each label and input pair gets its own 29-pixel row, with 6 pixels of bottom padding to
        ' separate the rows.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProductNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProductNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EndClientIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EndClientIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' This is the only percent-height row in the column, so the notes row, not the fixed
        ' 29-pixel rows, is the one sized by the space left over.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsActiveCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsActiveCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' The second column holds a single empty cell and sits to the right of the 600-wide form
        ' column, filling the width that remains.
        viewSections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        viewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

        ' Button bar: an empty leading cell, then Cancel, then Save, each button 100 wide with a
        ' 10-pixel right gap.
        viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        viewSections(1).AddViewColumn(New ViewColumn())
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        ' AutoScroll is turned on with a minimum scroll area of 1150 by 447, so the tab can be
        ' scrolled when it is shown smaller than that.
        Return New Panel(
                viewSections
            ) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}

    End Function

    '## Configure ProductSelectionItem Tab
    Private Function GetProductSelectionItemPanel() As Panel

        ' Starts with a 39-pixel filter bar and a percent-height grid section. The button bar is
        ' appended as the third section, which is why it is reached later as index 2.
        Dim viewSections As New List(Of ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 39},
            New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

        ' An empty percent-width column comes first, so the 500-wide filter column is placed after
        ' it at the right of the bar.
        viewSections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

        ' The filter column holds a 150-wide label and a combo box sized in percent, using the
        ' same pattern as the Main tab's form rows.
        viewSections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
        viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProductSelectionItem_ProductTypeIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProductSelectionItem_ProductTypeIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        ' The grid is the only control in the full-height section and is sized at 100 percent of
        ' its row.
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProductSelectionItemGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' This matches the Main tab's bar: an empty leading cell, then item Cancel and Save, 100
        ' wide each with a 10-pixel gap.
        viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        viewSections(2).AddViewColumn(New ViewColumn())
        viewSections(2).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        viewSections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
        viewSections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProductSelectionItemCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProductSelectionItemSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        ' Same AutoScroll setup as the Main tab, but with a minimum scroll height of 269 instead
        ' of 447.
        Return New Panel(
                viewSections
            ) With {.AutoScrollMinSize = New Size(1150, 269), .AutoScroll = True}

    End Function

#End Region

End Class


End Namespace
