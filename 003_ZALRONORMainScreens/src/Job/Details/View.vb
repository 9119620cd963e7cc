' Builds the job details screen by placing controls already held in the configuration's Fields
' into nested layout descriptions. Each ViewSection holds ViewColumns, each column holds ViewRows,
' and each row holds ViewCells sized either in absolute pixels or in percent. CreateScreen
' assembles a header band and a content area whose only cell is the tab dock, and it fills that
' dock with three tabs from the private panel builders. Initialise selects the main tab, which
' only CreateScreen adds within this class, so CreateScreen has to run first.
' DisplayJobCardReportPanel adds a report tab later, when called, and the configuration object is
' the only state the methods share.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Extensions.Controls
Imports RalnoRo.WinForms.Constants

Namespace Job.Details
''' <summary>
''' Creates no controls of its own. Every layout method reads its controls from _cfg.Fields, so each
''' builder places the same control instances every time it runs.
''' </summary>
Public Class View

#Region "Stored Session Variables"

#End Region

    ''' <summary>
    ''' Source of every placed control and of the tab dock. It is set once in the constructor and
    ''' read by every method that follows.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only keeps the configuration as given. Nothing is laid out until CreateScreen or
    ''' DisplayJobCardReportPanel is called.
    ''' </summary>
    Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Brings the main tab to the front. Within this class TAB_MAIN is added to the dock only by
    ''' CreateScreen, so calling this before CreateScreen asks for a tab this class has not yet
    ''' added.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab(TAB_MAIN)
    End Sub

    ''' <summary>
    ''' Builds a fresh report panel on each call and adds it to the dock under TAB_JOBCARD. What a
    ''' second call does with a TAB_JOBCARD tab that already exists is decided by AddTabToTabDock,
    ''' not here.
    ''' </summary>
    Public Sub DisplayJobCardReportPanel()
        _cfg.Fields.Tabs.AddTabToTabDock(TAB_JOBCARD, GetJobCardReportPanel())
    End Sub

    ''' <summary>
    ''' Returns a two-section layout: a 118 px header band, and a content section with no size given
    ''' that holds the tab dock. The header rows come to 32 + 32 + 29 = 93 px. That leaves 25 px of
    ''' the 118, of which the column's 10 px top and bottom padding take 20. Calling this also adds
    ''' three tabs to the dock as a side effect.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        'Header Panel
        Dim sections As New List(Of ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}
        }
        ' The header column takes its back and fore colours from MAINFORMSV and pads its content
        ' by 10 px on every side.
        sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

        ' Rows are addressed by index straight after AddViewRow, so each index must equal the
        ' number of rows already added to this column. Adding a row in the middle means
        ' renumbering every later index.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ' The title is the only percent cell in the row, so it takes the width left over after the
        ' fixed 300 px user info cell. A wider window widens only the title.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ' The subtitle row has a single full-width cell with nothing beside it.
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Four action buttons, each 160 px with a 10 px right gap, take 640 px of this row. The
        ' trailing cell has no control and no size set, so its width comes from ViewCell's
        ' defaults.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MarkAsCompleteButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CancelJobButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EditJob_CopyButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

        'Content Panel
        sections.Add(New ViewSection())
        ' The content column carries only an Id and no size, so its extent is left to the layout's
        ' defaults.
        sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' Tabs are added in this order: main, job items, job options. Each builder call creates a
        ' new panel description around the same field controls.
        _cfg.Fields.Tabs.AddTabToTabDock(TAB_MAIN, GetMainPanel())
        _cfg.Fields.Tabs.AddTabToTabDock(TAB_JOBITEM, GetJobItemPanel())
        _cfg.Fields.Tabs.AddTabToTabDock(TAB_JOBOPTION, GetJobOptionPanel())

        ' This single row holds the tab dock control itself, which is how the tabs added above
        ' become visible. Its cell is given through the ViewCells initializer rather than
        ' ViewCells.Add.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                                      New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
                        }
                        })

        ' The outer panel is tagged with the screen panel Id from the library constants, alongside
        ' the header and content Ids used above.
        Return New LayoutPanel(sections) With {
            .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
        }

    End Function

    ''' <summary>
    ''' Lays out the main tab as two side-by-side columns, both set to 100 percent width, above a 35
    ''' px footer holding Cancel and Save. As in the header, every row index used below must match
    ''' the order in which rows were added to that column.
    ''' </summary>
    Private Function GetMainPanel() As Panel

        'Start Section
        Dim sections As New List(Of ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
        }
        ' In the left column the labels are a fixed 150 px and each field's percent cell takes
        ' whatever width remains. Every cell has 6 px of bottom padding inside its 29 px row.
        sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Row 0 has these fixed widths: 150 label + 110 quote label + 70 quote number + 80 button
        ' = 410 px. The quote label and the button also carry 15 px and 6 px of left padding, and
        ' the job number box gets the rest.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.QuoteNoTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(15, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.QuoteNoTextTextBox, .WidthSizeType = SizeType.Absolute, .Width = 70, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_EditQuoteButton, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(6, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Like row 0, each following left-column row begins with the same 150 px label cell. This
        ' keeps every first field box starting at the same x position.
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobStatusNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' In row 2 the first checkbox sits in the stretching percent cell. The second label and
        ' checkbox are fixed at 150 + 40 px and the product button at 151 px, which makes 491 px
        ' fixed in this row.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsNextJobBatchCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsNextJobBatchCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsReadyToPurchaseCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(15, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsReadyToPurchaseCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 40, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_ViewJobProductButton, .WidthSizeType = SizeType.Absolute, .Width = 151, .Padding = New Padding(6, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientContactIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientContactIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PORefTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PORefTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobByUIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobByUIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Row 7 pairs the stretching added-by name with a 70 px label and a 160 px date box at the
        ' right. Row 9 repeats the same 70/160 split after the same 150 px label and percent
        ' field, so the two date boxes line up.
        sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddedByUserDisplayNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddedByUserDisplayNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddedDateTimeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 70, .Padding = New Padding(15, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddedDateTimeTextBox, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Start date and target date use date pickers, while the completion date two rows down is
        ' a text box in a fixed 160 px cell.
        sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StartDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StartDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TargetCompletionDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TargetCompletionDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompletionDateTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 70, .Padding = New Padding(15, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompletionDateTextBox, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})

        ' The notes row is the only percent-height row in this column. It absorbs whatever height
        ' is left after the ten 29 px rows above it, 290 px in total.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' In the right column the labels are 130 px, the first fields 150 px and the second labels
        ' 110 px with 15 px left padding, and the last cell in each row stretches. Keeping these
        ' widths the same keeps the second pairs aligned from row to row.
        sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

        sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.QuotePriceTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.QuotePriceTextBox, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobPriceTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(15, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobPriceTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TotalOptionPriceExcVATTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TotalOptionPriceExcVATTextBox, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        ' This percent cell has no control and takes the width a second label and field would use.
        ' That leaves the option total at a fixed 150 px, like the first fields above and below
        ' it.
        sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

        sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EndClientIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EndClientIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsVehicleOnSiteCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsVehicleOnSiteCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Manufacturer and vehicle model share one row: a 150 px manufacturer box, then a model
        ' box that stretches.
        sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ManufacturerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ManufacturerIDComboBox, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.VehicleModelIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(15, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.VehicleModelIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProductionYearTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProductionYearTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NoOfAxlesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NoOfAxlesTextBox, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GVWTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(15, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GVWTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CabTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CabTypeIDComboBox, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BuildTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(15, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BuildTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.VehicleLengthTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.VehicleLengthTextBox, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LengthDimensionTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(15, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LengthDimensionTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.VehicleWidthTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.VehicleWidthTextBox, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.WidthDimensionTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(15, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.WidthDimensionTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.VehicleHeightTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.VehicleHeightTextBox, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeightDimensionTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(15, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeightDimensionTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Chassis colour and number follow the same 130/150/110/stretch pattern as rows 4 and 6 to
        ' 10.
        sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ChassisColourTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ChassisColourTextBox, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ChassisNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(15, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ChassisNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FileLocationTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FileLocationTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' The file path box stretches between its 130 px label and two 80 px buttons, each with 6
        ' px of left padding.
        sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_FileLocationSelectorButton, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(6, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_ExtViewFileFolderButton, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(6, 0, 0, 6)})

        ' The footer is a 35 px section whose single 30 px row starts with an empty cell, followed
        ' by fixed 100 px Cancel and Save buttons. GetJobItemPanel and GetJobOptionPanel repeat
        ' this same footer shape.
        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        sections(1).AddViewColumn(New ViewColumn())
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        ' With AutoScroll on, the panel gets a minimum scroll area of 1150 by 447 px. For
        ' comparison, the right column's thirteen 29 px rows alone total 377 px before padding and
        ' the footer.
        Return New Panel(sections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Places the job item grid above an additional notes box, with the same footer as the main
    ''' tab. The grid's row is the only percent row in the column, so it gets the height left after
    ''' the 29 px label row and the 145 px notes row, 174 px together.
    ''' </summary>
    Private Function GetJobItemPanel() As Panel

        'Start Section
        Dim sections As New List(Of ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
        }
        sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobItemGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The notes label sits alone in its own row, above the notes box rather than beside it as
        ' on the main tab.
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AdditionalNotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})

        ' Because this row is a fixed 145 px, the notes box keeps its height when the tab is
        ' resized and any extra height goes to the grid.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 145})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AdditionalNotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        sections(1).AddViewColumn(New ViewColumn())
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobItemCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobItemSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        Return New Panel(sections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Same structure as GetJobItemPanel without the notes rows. The grid's percent row is the only
    ''' row in the column, so it fills everything above the footer apart from the 10 px column
    ''' padding.
    ''' </summary>
    Private Function GetJobOptionPanel() As Panel

        'Start Section
        Dim sections As New List(Of ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
        }
        sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobOptionGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        sections(1).AddViewColumn(New ViewColumn())
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobOptionCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobOptionSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        ' The minimum scroll height here is 240 px rather than the 447 px set on the other two tab
        ' panels.
        Return New Panel(sections) With {.AutoScrollMinSize = New Size(1150, 240), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Wraps the configuration's job card report in one section, one column and one row with no
    ''' sizes set, so all sizing falls to the layout defaults. Its cell sets Report instead of
    ''' Control, the only cell in this class that does so.
    ''' </summary>
    Private Function GetJobCardReportPanel() As Panel
        Dim sections As New List(Of ViewSection) From {
            New ViewSection
        }

        ' This column is created without an initializer, so it sets none of the padding the other
        ' panels' columns give explicitly.
        sections(0).AddViewColumn(New ViewColumn)

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Report = _cfg.Fields.JobCard_TabReport}}
                                                })

        ' Returned without the AutoScroll settings that the other three tab panels apply.
        Return New Panel(sections)
    End Function

End Class
End Namespace
