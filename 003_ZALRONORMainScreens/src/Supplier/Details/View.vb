' Builds the supplier details screen as a tree of layout sections, columns, rows and cells,
' placing controls that all come from the configuration's Fields rather than creating any itself.
' CreateScreen assembles a fixed-height header holding the title, user info, subtitle and delete
' button, and a content section holding the tab dock. While doing so it calls each of the three
' private panel builders once and registers their results as the Main, Contact and ContactLog
' tabs. Initialise then selects the Main tab by that same key, so it relies on CreateScreen having
' registered the tab first. Every builder addresses sections, columns and rows by position, so
' each index refers to whatever was added at that position earlier in the same method.
Namespace Supplier.Details
Public Class View
    ''' <summary>
    ''' Supplies every control placed on the screen through its Fields member; the view only
    ''' positions these existing instances, so their state and events belong to whoever owns the
    ''' configuration.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Stores the configuration as given without checking it; every later method reads _cfg.Fields,
    ''' so a Nothing argument only fails, with a NullReferenceException, when CreateScreen or
    ''' Initialise first uses it.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    Public Sub Initialise()
        ' The key "Main" matches the first tab name passed to AddTabToTabDock in CreateScreen, so
        ' this is meant to run after CreateScreen has registered that tab.
        _cfg.Fields.Tabs.SelectTab("Main")
    End Sub

    ''' <summary>
    ''' Builds the whole screen: section 0 is the header and section 1 the content area holding the
    ''' tab dock. Each call places the same _cfg.Fields controls and registers the three tabs again,
    ''' because the panel builders run inside this method.
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        ' Section 0 has an absolute height of 118. The three header rows below are 32, 32 and 29
        ' pixels, 93 in total, and with the column's 10-pixel top and bottom padding that comes to
        ' 113, under the section's 118.
        Dim views As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
            New RalnoRo.WinForms.Layout.Views.ViewSection() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 118
            }
        }


        '--Header Panel--
        views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
            .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
            .BackColor = MAINFORMSV.ApplicationColor,
            .ForeColor = MAINFORMSV.ForeColor,
            .Padding = New Padding(10, 10, 10, 10)
        })

        ' Rows are appended to column 0 in order, so ViewRows(0), (1) and (2) below refer to the
        ' first, second and third AddViewRow calls; inserting a row means renumbering every later
        ' index.
        views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 32
        })

        ' The title takes a percentage width while the user info label beside it is fixed at 300,
        ' so the title is the cell that absorbs any change in the screen's width.
        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.HeaderPanelTitleLabel,
            .WidthSizeType = SizeType.Percent,
            .Width = 100
        })

        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
            .WidthSizeType = SizeType.Absolute,
            .Width = 300
        })

        views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 32
        })

        ' A single full-width cell, so the subtitle spans the whole row, unlike the title, which
        ' shares its row with the user info label.
        views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
            .WidthSizeType = SizeType.Percent,
            .Width = 100
        })

        ' The third header row is 29 pixels, shorter than the two 32-pixel label rows, and holds
        ' the delete button.
        views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        ' The delete button is fixed at 160 pixels, with 10 pixels of right padding separating it
        ' from the cell that follows.
        views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.DeleteButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 160,
            .Padding = New Padding(0, 0, 10, 0)
        })

        ' An empty cell with no size or control set follows the button, so its width comes from
        ' the ViewCell defaults.
        views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())


        '--Content Panel--
        views.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())

        ' views(1) is the content section appended just above. It is given no height, so its
        ' sizing comes from the ViewSection defaults, and its single column is tagged with the
        ' CONTENT_PANEL id.
        views(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                              .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' GetMainPanel, GetContactPanel and GetContactLogPanel are written without parentheses,
        ' which Visual Basic treats as calls, so each panel is built here and its result passed
        ' in. "Main", "Contact" and "ContactLog" are the keys that SelectTab calls such as the one
        ' in Initialise must use.
        _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)
        _cfg.Fields.Tabs.AddTabToTabDock("Contact", GetContactPanel)
        _cfg.Fields.Tabs.AddTabToTabDock("ContactLog", GetContactLogPanel)

        ' The tab dock goes into a single row and cell with no sizes set, making it the only
        ' control the content section holds.
        views(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.Tabs.TabDock
                }
            }
        })


        ' Nothing is passed as the second LayoutPanel argument, as each panel builder in this
        ' class also does; the SCREEN_PANEL id marks the returned root.
        Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(views, Nothing) With {
            .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
        }

    End Function

    ''' <summary>
    ''' Builds the Main tab: one section split into a 600-pixel field column, a 550-pixel address
    ''' and contact column and a percentage spacer column, plus a 35-pixel button strip below.
    ''' </summary>
    Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        ' Section 0 is sized by percentage while the button section added at the end is absolute,
        ' so section 0 is the one whose height varies with the tab.
        Dim views As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
            New RalnoRo.WinForms.Layout.Views.ViewSection() With {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            }
        }

        ' Column 0 has a fixed 600-pixel width and 10 pixels of padding on every side. Each of its
        ' rows pairs a 150-pixel label cell with a 100 percent control cell, so the controls line
        ' up in one column after the labels.
        views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
            .WidthSizeType = SizeType.Absolute,
            .Width = 600,
            .Padding = New Padding(10, 10, 10, 10)
        })

        ' Rows are appended in display order; ViewRows(n) in the following lines is the result of
        ' the (n+1)th AddViewRow call, so inserting a field shifts every later index.
        views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        ' Each label and control cell has 6 pixels of bottom padding, which keeps a gap between
        ' the 29-pixel rows.
        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.SupplierNameTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.SupplierNameTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.SupplierTypeIDComboBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.SupplierTypeIDComboBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.VATNoTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.VATNoTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        views(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.SageAccountRefTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.SageAccountRefTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        ' The notes row is the only percentage-height row in column 0, so it takes whatever height
        ' the other five 29-pixel rows (145 pixels) leave, and the notes box grows with the
        ' window.
        views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Percent,
            .Height = 100
        })

        views(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.NotesTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.NotesTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        ' The active row is appended after notes, so it sits beneath the stretching notes box as
        ' ViewRows(5).
        views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        views(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.IsActiveCheckBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.IsActiveCheckBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        '--Details Panel-- 

        views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
            .WidthSizeType = SizeType.Absolute,
            .Width = 550,
            .Padding = New Padding(10, 10, 10, 10)
        })


        ' This column is ViewColumns(1) because it is the second AddViewColumn call on section 0;
        ' its 13 rows are all 29 pixels, 377 in total.
        views(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        views(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.Address1TextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.Address1TextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        views(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .WidthSizeType = SizeType.Absolute,
            .Width = 150
        })

        views(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.Address2TextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        views(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .WidthSizeType = SizeType.Absolute,
            .Width = 150
        })

        views(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.Address3TextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        views(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.TownTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.TownTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        views(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.CountyTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.CountyTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        views(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.PostcodeTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.PostcodeTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        ' The blank cell here is 144 pixels, not 150, because the button cell adds 6 pixels of
        ' left padding: 144 + 6 = 150, so the edit address button lines up with the text boxes
        ' above.
        views(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .WidthSizeType = SizeType.Absolute,
            .Width = 144
        })

        views(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.Main_EditAddressButton,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(6, 0, 0, 6)
        })

        views(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        ' A row holding only an empty full-width cell, which leaves a 29-pixel gap between the
        ' address block and the phone and contact fields.
        views(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .WidthSizeType = SizeType.Percent,
            .Width = 100
        })

        views(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        ' Rows 8 to 12 follow the same label-plus-control pattern as column 0; their indices start
        ' at 8 because rows 0 to 7 were added above.
        views(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.MainPhoneTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.MainPhoneTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        views(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.MainFaxTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.MainFaxTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        views(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.KeyContactNameTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.KeyContactNameTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        views(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.KeyContactPhoneTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.KeyContactPhoneTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        views(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.KeyContactEmailTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.KeyContactEmailTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })


        'spacer
        views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(10, 10, 10, 10)
        })


        ' The third column, ViewColumns(2), is percentage-width and holds one empty full-size
        ' cell, so widening the window enlarges this blank area while the 600- and 550-pixel
        ' columns keep their widths.
        views(0).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Percent,
            .Height = 100
        })

        views(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .WidthSizeType = SizeType.Percent,
            .Width = 100
        })


        'buttons
        views.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 35
                 })


        ' views(1) here is the button section appended just above, within this method's own list,
        ' not CreateScreen's content section; its column has no width set.
        views(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn())

        views(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                           .HeightSizeType = SizeType.Absolute,
                                           .Height = 30})

        'Spacer
        views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

        ' The sizeless spacer cell comes first in the row, and the Cancel and Save buttons follow
        ' at 100 pixels each with 10 pixels of right padding.
        views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.MainCancelButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 100,
            .Padding = New Padding(0, 0, 10, 0)})

        views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.MainSaveButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 100,
            .Padding = New Padding(0, 0, 10, 0)})


        ' The minimum scroll width of 1150 equals the two fixed columns, 600 + 550, so scroll bars
        ' appear once the tab is narrower than those columns; the 447 minimum height is a fixed
        ' value.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(views, Nothing) With {
                                                           .AutoScrollMinSize = New System.Drawing.Size(1150, 447),
                                                           .AutoScroll = True
        }

    End Function


    ''' <summary>
    ''' Builds the Contact tab: a top strip with the add contact button, a percentage section
    ''' holding the contact grid, and a bottom strip with Cancel and Save.
    ''' </summary>
    Private Function GetContactPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        ' Two sections are created up front, so views(0) is the 39-pixel top strip and views(1)
        ' the percentage section; the button section appended later becomes views(2).
        Dim views As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
               New RalnoRo.WinForms.Layout.Views.ViewSection() With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 39
               },
               New RalnoRo.WinForms.Layout.Views.ViewSection() With {
                   .HeightSizeType = SizeType.Percent,
                   .Height = 100
               }
           }


        ' The 200-pixel first column holds the 160-pixel add contact button, and the percentage
        ' column after it carries only a spacer, so the button keeps its width as the tab widens.
        views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
            .WidthSizeType = SizeType.Absolute,
            .Width = 200,
            .Padding = New Padding(10, 10, 10, 10)
        })

        views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.Contact_AddContactButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 160,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(10, 10, 10, 10)
        })

        views(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        'Spacer
        views(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .WidthSizeType = SizeType.Percent,
            .Width = 100})

        ' A single percentage column and row give the grid the whole of section 1, with 10 pixels
        ' of padding around it.
        views(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
            .WidthSizeType = SizeType.Percent,
                                                     .Width = 100,
                                                     .Padding = New Padding(10, 10, 10, 10)})

        views(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Percent,
            .Height = 100})

        views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.ContactGrid,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)})

        'buttons
        views.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 35
                 })


        ' views(2) is the button section, since the initial list already held two sections; its
        ' layout mirrors the Main tab's button strip: spacer, then Cancel, then Save.
        views(2).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn())

        views(2).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                           .HeightSizeType = SizeType.Absolute,
                                           .Height = 30})

        'Spacer
        views(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

        views(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                   .Control = _cfg.Fields.ContactCancelButton,
                                   .WidthSizeType = SizeType.Absolute,
                                   .Width = 100,
                                   .Padding = New Padding(0, 0, 10, 0)})

        views(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                   .Control = _cfg.Fields.ContactSaveButton,
                                   .WidthSizeType = SizeType.Absolute,
                                   .Width = 100,
                                   .Padding = New Padding(0, 0, 10, 0)})


        ' The minimum scroll width of 1150 matches the Main and Contact Log tabs, so all three
        ' start scrolling at the same width; the minimum height here is 269.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(views, Nothing) With {
                                                           .AutoScrollMinSize = New System.Drawing.Size(1150, 269),
                                           .AutoScroll = True}

    End Function

    ''' <summary>
    ''' Builds the Contact Log tab with the same top strip and grid structure as the Contact tab,
    ''' plus a filter combo box in the top strip and no Cancel or Save strip.
    ''' </summary>
    Private Function GetContactLogPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        ' views(0) is the 39-pixel top strip and views(1) the percentage section for the grid; no
        ' third section is added in this method.
        Dim views As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
               New RalnoRo.WinForms.Layout.Views.ViewSection() With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 39
               },
               New RalnoRo.WinForms.Layout.Views.ViewSection() With {
                   .HeightSizeType = SizeType.Percent,
                   .Height = 100
               }
           }


        views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
            .WidthSizeType = SizeType.Absolute,
            .Width = 200,
            .Padding = New Padding(10, 10, 10, 10)
        })

        views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.ContactLog_AddContactLog_SupplierButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 160,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(10, 10, 10, 10)
        })

        views(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        'Spacer
        views(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .WidthSizeType = SizeType.Percent,
            .Width = 100})

        ' A third, 500-pixel column is added to the top strip after the percentage spacer column,
        ' so the filter keeps a fixed width and the spacer absorbs any extra width.
        views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})

        views(0).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })

        ' As in the Main tab, a 150-pixel label cell is followed by a 100 percent control cell, so
        ' the combo box gets the rest of the 500-pixel column.
        views(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.ContactLog_ContactIDFilterComboBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)
        })

        views(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.ContactLog_ContactIDFilterComboBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        ' Section 1 has one percentage column and one percentage row, so the log grid takes all
        ' the space below the top strip.
        views(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
                                                     .Padding = New Padding(10, 10, 10, 10)})

        views(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Percent,
            .Height = 100})

        ' The log grid fills the only cell of section 1, with 6 pixels of bottom padding like the
        ' Contact tab's grid.
        views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
            .Control = _cfg.Fields.ContactLogGrid,
            .WidthSizeType = SizeType.Percent,
                                           .Width = 100,
                                           .Padding = New Padding(0, 0, 0, 6)})


        ' The minimum height of 229 is lower than the Contact tab's 269, while the 1150 width is
        ' the same as the other tabs.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(views, Nothing) With {
                                                           .AutoScrollMinSize = New System.Drawing.Size(1150, 229),
                                                           .AutoScroll = True
        }
    End Function

End Class
End Namespace
