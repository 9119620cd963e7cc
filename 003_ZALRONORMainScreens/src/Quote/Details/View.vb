' Builds the layout of a quote details screen as nested lists of view sections, columns, rows and
' cells, placing controls that already exist on the configuration's Fields rather than creating
' any. CreateScreen makes a fixed-height header with title, user info, subtitle and a row of
' action buttons. It registers the Main, QuoteItem and QuoteOption panels on the shared tab dock,
' then returns a LayoutPanel whose content section holds that dock. Each Get...Panel function
' builds one tab page from the same pattern: percent-sized body sections, absolute-sized rows, and
' a footer whose leading empty cell precedes Cancel and Save. Initialise selects the "Main" tab,
' which in this class is only added by CreateScreen. DisplayQuotationReportPanel adds a report tab
' on demand.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports Telerik.WinControls.UI

Namespace Quote.Details
    ''' <summary>
    ''' Holds no state of its own beyond the configuration, so every panel it builds reads the same
    ''' control instances and the same tab dock from _cfg.Fields.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Single source of every control, label and button placed by the builders below, and of
        ''' the Tabs object that owns the tab dock.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The configuration is stored as given with no check, so a Nothing argument only fails
        ''' later, with a NullReferenceException on the first method that reads _cfg.Fields.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Selects the tab registered under the key "Main"; in this class that key is only added
        ''' inside CreateScreen.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub

        ''' <summary>
        ''' Named without AddressOf, the parameterless GetQuotationReportPanel is invoked here, so
        ''' each call builds a fresh report panel before handing it to AddTabToTabDock. What a
        ''' second call does with the existing "Quotation" tab is decided by AddTabToTabDock.
        ''' </summary>
        Public Sub DisplayQuotationReportPanel()
            _cfg.Fields.Tabs.AddTabToTabDock("Quotation", GetQuotationReportPanel)
        End Sub

        ''' <summary>
        ''' Produces the whole screen as two sections. The first is a 118 px header; the second is
        ''' added with no size settings and holds the tab dock. Worked height for the header: three
        ''' rows of 32, 32 and 29 px give 93 px, plus 10 px top and bottom padding, for 113 px
        ''' inside the 118 px section. Row indices used below (ViewRows(0), (1), (2)) depend on the
        ''' order of the AddViewRow calls, so inserting a row means renumbering every later index.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            Dim sections As New List(Of ViewSection) From
                {
                    New ViewSection With {
                        .HeightSizeType = Windows.Forms.SizeType.Absolute,
                        .Height = 118
                    }
                }

            ' Header
            sections(0).AddViewColumn(New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
            })
            ' -- Title
            ' -- User info
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 32
            })
            ' Under Windows Forms SizeType rules, absolute cells are sized first and percent cells
            ' share what is left. The title therefore stretches, while the user info label keeps
            ' its 300 px at the right.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
            })
            ' Fixed width, so the user info label does not shrink as the form narrows; only the
            ' title cell gives up space.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 300
            })
            ' -- Sub title
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 32
            })
            ' The subtitle is the only cell in row 1, so at 100 percent it spans the whole header
            ' width.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
            })
            ' Spacing
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })

            ' Edit Quote Version Button
            ' Copy Quote Button
            ' Email Quote Button
            ' Edit Quote to Job Button
            ' Mark as Rejected Button

            ' Cancel Quote button
            ' Delete Button
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.EditQuoteVersionButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 160,
                .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
            })
            ' These buttons go into row index 2, the 29 px row added after the subtitle. Seven
            ' cells of 160 px each take 1120 px before the trailing empty cell. Each has 10 px
            ' right padding to separate it from the next button.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.EditQuoteCopyButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 160,
                .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
            })
            ' The order of these Add calls is the left-to-right order of the buttons on screen;
            ' moving a block moves the button.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.EmailQuoteButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 160,
                .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
            })
            ' Same 160 px width and 10 px right padding as its neighbours; changing one width
            ' shifts every button to its right.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.EditQuoteToJobButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 160,
                .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
            })
            ' Keeps the uniform 160 px size, so the row's fixed total stays at seven times 160 px.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.MarkAsRejectedButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 160,
                .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
            })
            ' Placed after the reject button and before delete, following the grouping in the
            ' comment above the buttons.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.CancelQuoteButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 160,
                .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
            })
            ' Last fixed-width button. The unsized cell added after it is the one left to take any
            ' remaining header width.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.DeleteButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 160,
                .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
            })


            ' Push
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

            ' Draw Panel Sections
            sections.Add(New ViewSection)
            ' The content section has no height settings, unlike the 118 px header. Its single
            ' column carries the CONTENT_PANEL id so the layout library can find it.
            sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' -- Tab items
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)
            ' The function names are invoked here because no AddressOf is used, so all three tab
            ' panels are built when CreateScreen runs, not when a tab is first shown. Registration
            ' order is Main, QuoteItem, QuoteOption, with Main added on the line before.
            _cfg.Fields.Tabs.AddTabToTabDock("QuoteItem", GetQuoteItemPanel)
            _cfg.Fields.Tabs.AddTabToTabDock("QuoteOption", GetQuoteOptionPanel)

            ' -- tabDock
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From
                {
                    New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
                }})

            ' The tab dock cell is added only after the three tabs are registered, so the dock
            ' already holds its pages when it is placed. The returned panel carries the
            ' SCREEN_PANEL id.
            Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ' TabDock Panels
        Private Function GetMainPanel() As Panel
            ' Builds the Main tab: a 100 percent body section with two columns of 100 percent
            ' each, which share the width equally, and a 35 px footer section. Column 1 has ten
            ' rows. Nine are 29 px (261 px in total) and the last, Notes, is sized by percent and
            ' takes the remaining height. Every ViewRows(n) index below must match the order of
            ' its AddViewRow call.
            Dim sections As New List(Of ViewSection) From
                {
                    New ViewSection With {
                        .HeightSizeType = Windows.Forms.SizeType.Percent,
                        .Height = 100
                    }
                }
            ' Column 1
            sections(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
            })
            ' - row 1 - Quote No, VersionNo
            ' - row 2 - Quote Status, Job Button
            ' - row 3 - Client ID, Client Edit Button
            ' - row 4 - ClientContactID
            ' - row 5 - Email Address Textbox
            ' - row 6 - Quote By
            ' - row 7 - Quote Date
            ' - row 8 - Added By, Added Date
            ' - row 9 - Sent Date Time
            ' - row 10 - Notes
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row 0 has fixed widths of 120, 80 and 140 px (340 px in total). Only the quote
            ' number box is percent-sized, so it alone absorbs width changes. The 6 px bottom
            ' padding used throughout keeps adjacent 29 px rows apart.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.QuoteNoTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 120,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.QuoteNoTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' The 15 px left padding separates the version pair from the quote number pair.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.VersionNoTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 80,
                .Padding = New Windows.Forms.Padding(15, 0, 0, 6)
            })
            ' The 140 px version box lines up with the 140 px added-date box in row 7, because
            ' both rows use the same 120/percent/80/140 pattern in the same column.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.VersionNoTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 140,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' -- Status
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row 1 pairs the status box with an 80 px button. The 6 px left padding separates the
            ' button from the stretching text box.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.QuoteStatusNameTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 120,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' Percent-sized, so the status box gets the column width minus the 120 px label and
            ' the 80 px button.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.QuoteStatusNameTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' Only the button's cell width is fixed here; what the button does is wired elsewhere.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.Main_ViewJobButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 80,
                .Padding = New Windows.Forms.Padding(6, 0, 0, 6)
            })
            ' -- Client ID
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row 2 repeats the label, stretching field and 80 px button pattern of row 1, so the
            ' combo box and the status box end at the same x position.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.ClientIDComboBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 120,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.ClientIDComboBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' Same 80 px width and 6 px left padding as the view job button, keeping the two
            ' buttons aligned one above the other.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.Main_EditClientButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 80,
                .Padding = New Windows.Forms.Padding(6, 0, 0, 6)
            })
            ' --- Contact Person
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row 3 has no button, so the contact combo box stretches across the width that rows 1
            ' and 2 give to their buttons.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.ClientContactIDComboBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 120,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' With only a 120 px label beside it, this combo box is wider than the ones in the
            ' rows above by the 80 px button cell.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.ClientContactIDComboBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' --- Email Address
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' New ViewCell() with parentheses is the same constructor call as New ViewCell without
            ' them. Both forms appear in this file.
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.EmailAddressTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 120,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' The email box spans the full remaining width, like the contact box above it.
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.EmailAddressTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' -- Quote by
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row 5, the quote-by combo box, uses the plain two-cell label and field pattern.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.QuoteByUIDComboBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 120,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.QuoteByUIDComboBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' -- Quote Date
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row 6 holds the quote date picker with the same 120 px label column, keeping every
            ' label edge in column 1 aligned.
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.QuoteDateDatePicker_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 120,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.QuoteDateDatePicker,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' -- AddedByUID, AddedDateTime
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row 7 copies row 0's cell widths (120, percent, 80, 140) and paddings. The
            ' added-date fields therefore sit directly under the version number fields.
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.AddedByUserDisplayNameTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 120,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.AddedByUserDisplayNameTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' The 15 px left padding matches the version label in row 0, so the two right-hand
            ' labels start at the same x position.
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.AddedDateTimeTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 80,
                .Padding = New Windows.Forms.Padding(15, 0, 0, 6)
            })
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.AddedDateTimeTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 140,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' -- Sent Date Time
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row 8, sent date and time, is read-only display in name only; this code sets layout,
            ' not editability.
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.SentDateTimeTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 120,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.SentDateTimeTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' -- Notes
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })
            ' Row 9 is the only percent-height row in column 1, so the Notes label and box grow
            ' with the tab while the nine rows above stay at 29 px each.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.NotesTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 120,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' The notes box fills both the remaining width and the remaining height of its row.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.NotesTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })

            ' Column 2
            sections(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
            })
            ' -- price 
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Column 2 uses 150 px label cells, 30 px wider than column 1's 120 px. The two
            ' columns' field edges therefore do not line up across the page.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.TotalExcVATTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.TotalExcVATTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' Row 1 of column 2, added before its cells like every other row; the index in the
            ' next lines must stay 1.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Same 150 px label and stretching field pattern as the total row above.
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.IVAPriceTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.IVAPriceTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' -- Customer
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row 2 of column 2 holds the end client combo box.
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.EndClientIDComboBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.EndClientIDComboBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })

            ' Spacing
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })

            ' The spacing row gets one empty percent-width cell with no control. The row still
            ' counts, which is why the vehicle rows start at index 4.
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
            })

            ' -- vehicle qty
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row 4, vehicle quantity, starts the block of vehicle fields that runs to row 12.
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.VehicleQtyTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.VehicleQtyTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' Manufacturer, Vehicle model
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row 5 holds two label-and-field pairs with fixed label widths of 150 and 120 px (270
            ' px). Both combo boxes are 100 percent, so they split the remaining width equally.
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.ManufacturerIDComboBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.ManufacturerIDComboBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' The second label in a paired row is 120 px with 15 px left padding, the same pattern
            ' used in rows 7, 10, 11 and 12.
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.VehicleModelIDComboBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 120,
                .Padding = New Windows.Forms.Padding(15, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.VehicleModelIDComboBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' Production year
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row 6, production year, uses a single stretching text box.
            sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.ProductionYearTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.ProductionYearTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' - noOfAxles
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row 7 pairs axle count and GVW in the same 150/percent/120/percent pattern as row 5.
            sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.NoOfAxlesTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.NoOfAxlesTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' The 15 px left padding separates the GVW pair from the axle pair.
            sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.GVWTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 120,
                .Padding = New Windows.Forms.Padding(15, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.GVWTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' Cab type
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row 8, cab type, is a single label and combo box pair.
            sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.CabTypeIDComboBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.CabTypeIDComboBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' Build type
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row 9, build type, follows the same two-cell pattern.
            sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.BuildTypeIDComboBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.BuildTypeIDComboBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' length
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Rows 10 to 12 each pair a measurement text box with a dimension type combo box. All
            ' three use identical widths, so the value boxes and the type boxes line up
            ' vertically.
            sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.VehicleLengthTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.VehicleLengthTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.LengthDimensionTypeIDComboBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 120,
                .Padding = New Windows.Forms.Padding(15, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.LengthDimensionTypeIDComboBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' width
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row 11 repeats row 10's widths exactly; keep them identical so the width fields stay
            ' aligned with the length fields.
            sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.VehicleWidthTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.VehicleWidthTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.WidthDimensionTypeIDComboBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 120,
                .Padding = New Windows.Forms.Padding(15, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.WidthDimensionTypeIDComboBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' height
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row 12 is the last measurement row. With rows 0 to 13 at 29 px each, column 2 has
            ' 406 px of fixed rows before its 20 px of vertical padding.
            sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.VehicleHeightTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.VehicleHeightTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.HeightDimensionTypeIDComboBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 120,
                .Padding = New Windows.Forms.Padding(15, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.HeightDimensionTypeIDComboBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })

            ' -- file location
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row 13 puts two 80 px buttons after the stretching path box, so the box gets the
            ' column width minus 150 + 80 + 80 px.
            sections(0).ViewColumns(1).ViewRows(13).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.FileLocationTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(13).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.FileLocationTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(1).ViewRows(13).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.Main_FileLocationSelectorButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 80,
                .Padding = New Windows.Forms.Padding(6, 0, 0, 6)
            })
            ' Second button in the row, with the same 6 px left padding as the one before it.
            sections(0).ViewColumns(1).ViewRows(13).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.Main_ExtViewFileFolderButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 80,
                .Padding = New Windows.Forms.Padding(6, 0, 0, 6)
            })

            ' Footer
            sections.Add(New ViewSection With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 35
            })

            ' The footer is sections(1) in this function's own list, unrelated to the content
            ' section of CreateScreen.
            sections(1).AddViewColumn(New ViewColumn)
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 30
            })
            ' The empty cell comes first and has no size set. It is the cell that can take the
            ' leftover width, which places the fixed 100 px Cancel and Save buttons against the
            ' right edge.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell()) ' Push
            ' Cancel is added before Save, so it appears to Save's left.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.MainCancelButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
            })
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.MainSaveButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
            })
            ' With AutoScroll on, a tab area smaller than 1150 × 447 px gets scroll bars instead
            ' of compressing the layout further. Of those 447 px, 35 go to the footer and 412 to
            ' the body section.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Drawing.Size(1150, 447), .AutoScroll = True}
        End Function


        ''' <summary>
        ''' Builds the QuoteItem tab: a grid, a notes label and a notes box, above the same kind of
        ''' 35 px footer as the Main tab. The grid row and the notes row are both 100 percent, so
        ''' they split the height left after the 29 px label row equally. At the 447 px minimum
        ''' height that is 447 − 35 − 29 − 20 padding = 363 px, or about 181 px each.
        ''' </summary>
        Private Function GetQuoteItemPanel() As Panel
            Dim sections As New List(Of ViewSection) From
                {
                    New ViewSection With {
                        .HeightSizeType = Windows.Forms.SizeType.Percent,
                        .Height = 100
                    }
                }
            sections(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
            })
            ' Percent-height row for the grid, one of the two rows that share the free height.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })
            ' The grid is the only cell in its row and fills it at 100 percent width.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.QuoteItemGrid,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' Fixed 29 px row holding only the notes label, between the two stretching rows.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The label cell is 150 px wide and nothing else is added to this row, so the rest of
            ' the row stays empty.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.AdditionalNotesTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })
            ' Second percent-height row; its 100 matches the grid row's 100, which is what makes
            ' the split even.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })
            ' The additional notes box fills its row in both directions.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.AdditionalNotesTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })

            ' Footer section, sized like the Main tab's footer: a 35 px section with a single 30
            ' px row.
            sections.Add(New ViewSection With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 35
            })
            sections(1).AddViewColumn(New ViewColumn)
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 30
            })
            ' Leading empty cell with no size, again pushing the two fixed buttons to the right
            ' edge.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell()) ' Push
            ' Cancel comes before Save, matching the order on the Main tab.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.QuoteItemCancelButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
            })
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.QuoteItemSaveButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
            })

            ' Same 1150 × 447 minimum scroll size as the Main tab.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Drawing.Size(1150, 447), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the QuoteOption tab: one grid filling a 100 percent section, above the same
        ''' footer layout as the other tabs.
        ''' </summary>
        Private Function GetQuoteOptionPanel() As Panel
            Dim sections As New List(Of ViewSection) From
                {
                    New ViewSection With {
                        .HeightSizeType = Windows.Forms.SizeType.Percent,
                        .Height = 100
                    }
                }
            ' The single column takes the full width, with 10 px padding on every side.
            sections(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
            })
            ' One percent-height row, so the grid takes all the body height.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })
            ' The grid is the only cell, at 100 percent width.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.QuoteOptionGrid,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
            })

            ' Footer added as sections(1), sized like the other tabs' footers.
            sections.Add(New ViewSection With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 35
            })
            sections(1).AddViewColumn(New ViewColumn)
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 30
            })
            ' Empty unsized leading cell before the fixed 100 px buttons.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell()) ' Push
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.QuoteOptionCancelButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
            })
            ' Save is the last cell, so it sits at the far right of the footer.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.QuoteOptionSaveButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
            })
            ' The minimum scroll height is 240 px here, lower than the 447 px of the other tabs.
            ' This tab has only the grid and the footer, so it starts scrolling at a smaller
            ' height.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Drawing.Size(1150, 240), .AutoScroll = True}
        End Function


        ''' <summary>
        ''' Wraps the configured report in one section, one column and one row, with no size
        ''' settings anywhere. The cell uses the Report property instead of Control.
        ''' </summary>
        Private Function GetQuotationReportPanel() As Panel
            Dim sections As New List(Of ViewSection) From {New ViewSection()}
            sections(0).AddViewColumn(New ViewColumn)
            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                                      New ViewCell With {.Report = _cfg.Fields.Quotation_TabReport}
                                     }})
            ' A new panel instance is returned on each call, so every DisplayQuotationReportPanel
            ' call passes a freshly built panel around the same report object.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections)
        End Function


    End Class
End Namespace
