' Describes the client details screen as a tree of layout objects and wraps the controls that the
' configuration's Fields already hold; no controls are created here. Sections contain columns,
' columns contain rows, and rows contain cells, each sized either as an absolute value or as a
' percent. CreateScreen builds a fixed header and a content area whose only cell holds the tab
' dock. Before placing the dock, it fills it with three tabs built by the private panel methods,
' and each of those returns a scrolling panel. Initialise selects a tab by the same "Main" key
' that CreateScreen registers.
Imports ZALRONOR.Main.Screens.Client.Details.Configuration
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Panels
Imports System.Drawing

Namespace Client.Details

''' <summary>
''' Holds no layout state of its own: every call rebuilds the section lists from scratch and reads
''' controls from the shared configuration each time.
''' </summary>
Public Class View

    ''' <summary>
    ''' The one piece of shared state: its Fields supply every control placed below plus the tab
    ''' container, so all builder methods depend on it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Stores the configuration without checking it, so a Nothing argument only surfaces when a
    ''' method first reads _cfg.Fields.
    ''' </summary>
    Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Selects the first tab by its string key, which must stay identical to the "Main" key passed
    ''' to AddTabToTabDock in CreateScreen, or the selection will not match that tab.
    ''' </summary>
    Public Sub Initialise()

        _cfg.Fields.Tabs.SelectTab("Main")

    End Sub

    ''' <summary>
    ''' Returns the top-level layout and also has a side effect on the shared tab container: it
    ''' registers three tab panels before placing the dock in the content section. The result has
    ''' two sections: a 118-high header and a content section left at its default sizing.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        ' The header height is fixed at 118. Its three rows take 32 + 32 + 29 = 93, and the
        ' column's padding adds 10 top and 10 bottom for 113, which leaves 5 spare. Adding a
        ' header row means raising this height too.
        Dim secs As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}}

        '-----
        ' Header Panel
        secs(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        ' Row 0 pairs a percent-sized title with a 300-wide user info label, so the title is the
        ' cell that gives way when the window narrows.
        secs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        secs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        secs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
        ' Rows are reached by index right after being added, so ViewRows(1) here is valid only
        ' because exactly one row was added before it; inserting a row means renumbering every
        ' later index.
        secs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ' The subtitle is the only cell in this row, so its 100 percent spans the whole header
        ' width inside the padding.
        secs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        ' This 29-high action row holds the delete button at a fixed 160 width. The 10 right
        ' padding keeps a gap before whatever cell follows.
        secs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        secs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        ' A cell with no control and default sizing, placed after the button as filler in the rest
        ' of the row.
        secs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

        '-----
        ' Content panel
        secs.Add(New ViewSection())

        ' The content column is tagged with the shared CONTENT_PANEL id, just as the header column
        ' carries HEADER_PANEL, so other code can find these parts by id rather than by position.
        secs(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' Each panel method runs here, at registration time, so the controls it reads from
        ' _cfg.Fields must already exist when CreateScreen is called. The keys "Main", "Contact"
        ' and "ContactLog" name the tabs for later selection.
        _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
        _cfg.Fields.Tabs.AddTabToTabDock("Contact", GetContactPanel())
        _cfg.Fields.Tabs.AddTabToTabDock("ContactLog", GetContactLogPanel())

        ' One row with one cell whose control is the tab dock itself, so the whole content area is
        ' given to the tabs.
        secs(1).ViewColumns(0).AddViewRow(New ViewRow with {.ViewCells = New List(Of ViewCell) From {
                                              New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}
                                          }})

        '-----
        ' Create layout
        Return New LayoutPanel(secs, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Builds the Main tab. It has a stretching form section and a 35-high button bar. The form
    ''' section has three columns: 480 for general client fields, 450 for address and contact
    ''' fields, and a 100 percent filler.
    ''' </summary>
    Private Function GetMainPanel() As Panels.Panel

        Dim mainSecs As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}}

        ' Each label cell here is 150 wide and each field is percent-sized. Out of 480 minus 20 of
        ' left and right padding, that leaves about 310 for each input.
        mainSecs(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 480, .Padding = New Padding(10, 10, 10, 10)}) ' Column 0

        ' Every 29-high row gives 6 bottom padding to both cells, so the controls get about 23 and
        ' there is a steady gap between rows.
        mainSecs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainSecs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainSecs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainSecs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientShortNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientShortNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainSecs(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.VATNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.VATNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainSecs(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AccountRefTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AccountRefTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainSecs(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AccountManagerUIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AccountManagerUIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' The only percent-height row in column 0, so the notes box absorbs all vertical space
        ' left after the seven fixed rows (7 × 29 = 203) and the checkbox row below it.
        mainSecs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        mainSecs(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' Placed after the stretching notes row, so the active checkbox stays just under the notes
        ' box at the foot of the column.
        mainSecs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainSecs(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsActiveCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsActiveCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' The second column uses 120-wide label cells instead of 150, so its inputs get 450 − 20 −
        ' 120 = 310, the same as in column 0.
        mainSecs(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 450, .Padding = New Padding(10, 10, 10, 10)}) ' Column 1

        mainSecs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainSecs(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Address1TextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Address1TextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainSecs(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 120})
        mainSecs(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Address2TextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainSecs(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 120})
        mainSecs(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Address3TextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainSecs(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TownTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TownTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainSecs(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CountyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CountyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainSecs(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PostcodeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PostcodeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The spacer is 114 rather than 120 because the button cell adds 6 of left padding: 114 +
        ' 6 = 120, which lines the edit-address button up with the text boxes above.
        mainSecs(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 114})
        mainSecs(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_EditAddressButton, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(6, 0, 0, 6)})
        mainSecs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The rows from here down follow the address block: phone and fax, then the key contact's
        ' name, phone and email, twelve fixed rows in all for this column.
        mainSecs(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainPhoneTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainPhoneTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainSecs(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainFaxTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainFaxTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainSecs(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.KeyContactNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.KeyContactNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainSecs(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.KeyContactPhoneTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.KeyContactPhoneTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainSecs(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.KeyContactEmailTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
        mainSecs(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.KeyContactEmailTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' A percent-width column holding one empty percent cell. It takes any extra width so that
        ' columns 0 and 1 keep their fixed 480 and 450.
        mainSecs(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)}) ' Column 2

        mainSecs(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        mainSecs(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

        '-----
        ' Controls cancel and save buttons
        mainSecs.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})

        ' The button bar uses the same pattern on every tab that has one: an empty leading cell
        ' first, then Cancel and Save, each 100 wide with 10 right padding. The order of the Add
        ' calls puts Cancel to the left of Save.
        mainSecs(1).AddViewColumn(New ViewColumn())
        mainSecs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        mainSecs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
        mainSecs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        mainSecs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        ' AutoScroll with a 1150 by 447 minimum means that below that size the panel shows scroll
        ' bars instead of squeezing the fixed 480 and 450 columns.
        Return New Panels.Panel(mainSecs, Nothing, Nothing) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}

    End Function

    ''' <summary>
    ''' Builds the Contact tab as three stacked sections: a 39-high toolbar, a percent-height grid
    ''' area and a 35-high button bar. The sections are added in that order, and the later index
    ''' references rely on it.
    ''' </summary>
    Private Function GetContactPanel() As Panels.Panel

        Dim contactSecs As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 39}}
        contactSecs.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})

        ' A 200-wide toolbar column holds the 160-wide add-contact button, and the percent column
        ' after it stays empty as filler.
        contactSecs(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(10, 10, 10, 10)}) ' Column 0

        contactSecs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        contactSecs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Contact_AddContactButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})

        contactSecs(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)}) ' Column 1

        contactSecs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        contactSecs(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

        '-----
        ' Create grid panel
        contactSecs(1).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        ' The grid's row and cell are both 100 percent, so the contact grid fills the middle
        ' section and takes any height the toolbar and button bar leave.
        contactSecs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})

        contactSecs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ContactGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        '-----
        ' Controls cancel and save buttons
        contactSecs.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})

        ' Index 2 refers to the button section because it was the third section appended;
        ' inserting a section above it would shift this index.
        contactSecs(2).AddViewColumn(New ViewColumn())
        contactSecs(2).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        contactSecs(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
        contactSecs(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ContactCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        contactSecs(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ContactSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        ' The minimum width matches the Main tab's 1150, so the horizontal scrolling is the same
        ' across tabs. The height minimum, 269, is lower than Main's because the grid has no fixed
        ' rows.
        Return New Panels.Panel(contactSecs, Nothing, Nothing) With {.AutoScrollMinSize = New Size(1150, 269), .AutoScroll = True}

    End Function

    ''' <summary>
    ''' Builds the Contact Log tab with the Contact tab's toolbar-plus-grid structure, but with no
    ''' cancel/save bar. It adds a contact filter to the right end of the toolbar.
    ''' </summary>
    Private Function GetContactLogPanel() As Panels.Panel

        Dim contactLogSecs As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 39}}
        contactLogSecs.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})

        contactLogSecs(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(10, 10, 10, 10)}) ' Column 0

        contactLogSecs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        contactLogSecs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ContactLog_AddContactLog_ClientButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})

        contactLogSecs(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)}) ' Column 1

        contactLogSecs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        contactLogSecs(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

        ' A third toolbar column, fixed at 500, pins the filter to the right: the percent column
        ' before it stretches, so the add button stays left and the filter stays right.
        contactLogSecs(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)}) ' Column 2

        contactLogSecs(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The filter label is 150 wide and the combo box takes the rest, about 500 − 20 − 150 =
        ' 330 after the column padding.
        contactLogSecs(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ContactLog_ContactIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        contactLogSecs(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ContactLog_ContactIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        '-----
        ' Create grid panel
        contactLogSecs(1).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        contactLogSecs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})

        ' The log grid fills the second section the same way the contact grid does. With no button
        ' bar, it reaches the bottom of the tab.
        contactLogSecs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ContactLogGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' The height minimum is 229 against the Contact tab's 269 because this panel has no button
        ' section; the width stays at 1150 to match the other tabs.
        Return New Panels.Panel(contactLogSecs, Nothing, Nothing) With {.AutoScrollMinSize = New Size(1150, 229), .AutoScroll = True}

    End Function

End Class

End Namespace
