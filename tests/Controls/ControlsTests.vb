Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Xunit

Namespace Controls
    ''' <summary>
    ''' Tests in one xUnit collection never run in parallel, which these tests need because they all
    ''' read and write the shared static state WFSV.CurrentUser and WFSV.IsSuppressEvents.
    ''' </summary>
    <Collection("WinForms")>
    Public Class ControlsTests
        Implements IDisposable

        ''' <summary>
        ''' The grid is built from this structure's type (GetType(Grid_Columns)), so NewGrid assigns
        ''' these shared columns before each Grid is constructed; being shared, they keep whatever
        ''' the last test assigned.
        ''' </summary>
        Private Structure Grid_Columns
            ''' <summary>
            ''' Its name matches the Boolean column of the data table, which the grid sets to True
            ''' on each row the user changes (see GridReportsTheRowsTheUserChanged).
            ''' </summary>
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property ID As GridColumn
            Public Shared Property Name As GridColumn
            ''' <summary>
            ''' Marked as a data action, so a read-only grid hides this column (see
            ''' ReadOnlyGridLocksCellsAndHidesDataActions).
            ''' </summary>
            Public Shared Property DeleteButton As GridColumn
        End Structure

        ''' <summary>
        ''' ID belongs to the main grid; the nested Child structure holds the columns of the second
        ''' DataGridView that ChildRowsOfTheCurrentRowShowUnderTheGrid finds inside the grid.
        ''' </summary>
        Private Structure Tree_Columns
            Public Shared Property ID As GridColumn
            Public Structure Child
                Public Shared Property PARENTID As GridColumn
                Public Shared Property LINE As GridColumn
            End Structure
        End Structure

        ''' <summary>
        ''' Shared by two tests, and each of them reassigns TypeID before it builds its Grid.
        ''' </summary>
        Private Structure Combo_Columns
            Public Shared Property TypeID As GridColumn
            Public Shared Property IsActive As GridColumn
        End Structure

        ''' <summary>
        ''' xUnit creates a new instance for each test, so every test starts with this user and
        ''' permission table, and Dispose clears them afterwards.
        ''' </summary>
        Public Sub New()
            ' The database's permission rows: type 1 full access, 2 read-only, 3 denied.
            Dim permissions As New DataTable
            permissions.Columns.Add("SECURITYGROUPNAME", GetType(String))
            permissions.Columns.Add("PERMISSIONTYPEID", GetType(Integer))
            permissions.Rows.Add("Admin", 1)
            permissions.Rows.Add("Clients", 2)
            permissions.Rows.Add("Stock", 3)
            ' Any group missing from this table resolves to AccessDenied, as the last assertion of
            ' SecurityGroupHidesOrLocksControls shows.
            WFSV.CurrentUser = New User With {.UserID = 1, .SecurityContext = New SecurityContext(permissions)}
        End Sub

        ''' <summary>
        ''' This resets the static state even when a test fails part-way, for example after it has
        ''' set IsSuppressEvents to True, so the next test in the collection is not affected.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            WFSV.CurrentUser = Nothing
            WFSV.IsSuppressEvents = False
        End Sub

        ''' <summary>
        ''' The group names map through the constructor's table: Stock (3) hides the control,
        ''' Clients (2) locks it, and Admin (1) leaves it visible and editable.
        ''' </summary>
        <Fact>
        Public Sub SecurityGroupHidesOrLocksControls()
            Dim denied As New NonMaskedTextBox
            denied.ControlPermissions.SecurityGroup = "Stock"
            denied.ApplyPermissionType()
            Dim readOnlyBox As New NonMaskedTextBox
            readOnlyBox.ControlPermissions.SecurityGroup = "Clients"
            readOnlyBox.ApplyPermissionType()
            ' IsDataAction is what disables this button under read-only; the close button in
            ' ReaderViewsTabsAndUsesOtherButtonsUntilTheScreenLocks has no IsDataAction and stays
            ' enabled under the same group.
            Dim save As New Button With {.IsDataAction = True}
            save.ControlPermissions.SecurityGroup = "Clients"
            save.ApplyPermissionType()
            Dim full As New NonMaskedTextBox
            full.ControlPermissions.SecurityGroup = "Admin"
            full.ApplyPermissionType()

            Assert.False(denied.Visible)
            Assert.True(readOnlyBox.IsReadOnly)
            Assert.False(save.ButtonControl.Enabled)
            Assert.False(full.IsReadOnly)
            Assert.True(full.Visible)
            Assert.Equal(PermissionType.AccessDenied, WFSV.CurrentUser.SecurityContext.GetPermissionType("Unknown group"))
        End Sub

        ''' <summary>
        ''' A design-time Hidden leaves the box visible and editable, and a design-time ReadOnly
        ''' locks a normal box but not one flagged IsFilter; only a runtime Hidden actually hides.
        ''' </summary>
        <Fact>
        Public Sub DesignPermissionLocksButNeverHides()
            Dim filter As New NonMaskedTextBox
            filter.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            filter.ApplyPermissionType()
            Dim locked As New NonMaskedTextBox
            locked.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            locked.ApplyPermissionType()
            Dim lockedFilter As New NonMaskedTextBox With {.IsFilter = True}
            lockedFilter.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            lockedFilter.ApplyPermissionType()

            Assert.True(filter.Visible)
            Assert.False(filter.IsReadOnly)
            Assert.True(locked.IsReadOnly)
            Assert.False(lockedFilter.IsReadOnly)
            ' The runtime type takes effect when it is set, without another call to
            ' ApplyPermissionType.
            filter.ControlPermissions.RuntimePermissionType = PermissionType.Hidden
            Assert.False(filter.Visible)
        End Sub

        ''' <summary>
        ''' A design-time None leaves the box editable, but a modal None disables the button as soon
        ''' as it is set, with no ApplyPermissionType call.
        ''' </summary>
        <Fact>
        Public Sub NoneLeavesADesignUsableButDisablesWhenTheScreenSetsIt()
            Dim box As New NonMaskedTextBox
            box.ControlPermissions.DesignPermissionType = PermissionType.None
            box.ApplyPermissionType()
            Dim save As New Button
            save.ControlPermissions.ModalPermissionType = PermissionType.None

            Assert.False(box.IsReadOnly)
            Assert.False(save.ButtonControl.Enabled)
        End Sub

        ''' <summary>
        ''' Read-only access still lets the user select tabs and use buttons that are not data
        ''' actions, until the screen's modal permission locks them.
        ''' </summary>
        <Fact>
        Public Sub ReaderViewsTabsAndUsesOtherButtonsUntilTheScreenLocks()
            Dim tab As New Tab With {.Name = "Main"}
            tab.ControlPermissions.SecurityGroup = "Clients"
            Dim close As New Button
            close.ControlPermissions.SecurityGroup = "Clients"
            close.ApplyPermissionType()

            Assert.True(tab.IsSelectable)
            Assert.True(close.ButtonControl.Enabled)
            close.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
            Assert.False(close.ButtonControl.Enabled)
        End Sub

        ''' <summary>
        ''' The button's height grows by the top padding only: 29 + 10 gives 39, and the right
        ''' padding adds nothing. The 14-point label must come out taller than a default Label.
        ''' </summary>
        <Fact>
        Public Sub CellPaddingAndLargeFontsLeaveRoomForTheText()
            Dim save As New Button With {.Height = 29}
            save.Padding = New Padding(0, 10, 10, 0)
            Dim title As New Label With {.Font = StyleHelper.GetFont(14), .Caption = "Titles"}

            Assert.Equal(39, save.Height)
            Assert.True(title.Height > New Label().Height)
        End Sub

        ''' <summary>
        ''' The box is set to 23 but grows to the absolute row's full 145, and the cell's bottom
        ''' padding of 6 does not reduce it.
        ''' </summary>
        <Fact>
        Public Sub MultiLineBoxTakesTheHeightOfItsRow()
            Dim notes As New NonMaskedTextBox With {.IsMultiLine = True, .Height = 23}
            Dim row As New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 145}
            row.ViewCells.Add(New ViewCell With {.Control = notes, .Padding = New Padding(0, 0, 0, 6)})
            ' A percent row's box fills what the absolute row leaves.
            Dim rest As New NonMaskedTextBox With {.IsMultiLine = True, .Height = 23}
            Dim percentRow As New ViewRow
            percentRow.ViewCells.Add(New ViewCell With {.Control = rest, .Padding = New Padding(0, 0, 0, 6)})
            Dim section As New ViewSection
            section.AddViewColumn(New ViewColumn)
            section.ViewColumns(0).AddViewRow(row)
            section.ViewColumns(0).AddViewRow(percentRow)

            ' PerformLayout sizes the rows without showing a form. The percent row gets what is
            ' left of the 500 height after 145, so its box is checked only loosely (above 250),
            ' and its actual height is given as the failure message.
            Using panel As New RalnoRo.WinForms.Layout.Panels.LayoutPanel(New List(Of ViewSection) From {section}) With {.Size = New Size(400, 500)}
                panel.PerformLayout()
                Assert.Equal(145, notes.Height)
                Assert.True(rest.Height > 250, rest.Height.ToString())
            End Using
        End Sub

        ''' <summary>
        ''' Only the second assignment may raise TextChanged; the first happens while
        ''' WFSV.IsSuppressEvents is True, so the count must be 1.
        ''' </summary>
        <Fact>
        Public Sub SuppressedEventsAreNotRaised()
            Dim box As New NonMaskedTextBox
            Dim raised As Integer = 0
            AddHandler box.TextChanged, Sub(s, e) raised += 1
            WFSV.IsSuppressEvents = True
            box.Value = "loaded"
            WFSV.IsSuppressEvents = False
            box.Value = "typed"
            Assert.Equal(1, raised)
        End Sub

        ''' <summary>
        ''' The list is put on a shown form so that WinForms binding has a BindingContext and
        ''' creates its items before selection is tested.
        ''' </summary>
        <Fact>
        Public Sub ListShowsNoRowUnlessGivenAValue()
            Dim clients As New DataTable
            clients.Columns.Add("ID", GetType(Integer))
            clients.Columns.Add("NAME", GetType(String))
            clients.Rows.Add(1, "City Buses Ltd")
            clients.Rows.Add(2, "County Transport")
            clients.Rows.Add(3, "Downtown Shuttle")
            Dim list As New ComboBox
            list.Initialize(clients, "ID", "NAME")
            Using form As New Form
                form.Controls.Add(list)
                form.Show()
                ' A plain bound ComboBox would select its first row; after Initialize this list
                ' selects none.
                Assert.Null(list.SelectedValue)

                ' Cleared, or set to a value the list lacks, after another row was chosen.
                list.SelectedValue = 2
                list.SelectedValue = Nothing
                Assert.Null(list.SelectedValue)
                Assert.Null(list.SelectedText)
                list.SelectedValue = 3
                ' 9 is not in the table, so the selection is cleared rather than left at 3.
                list.SelectedValue = 9
                Assert.Null(list.SelectedValue)
                list.SelectedValue = 2
                ' Initialize again keeps the current value (2) when it is still in the data, and
                ' keeps a cleared selection cleared.
                list.Initialize(clients, "ID", "NAME")
                Assert.Equal(2, list.SelectedValue)
                list.SelectedValue = Nothing
                list.Initialize(clients, "ID", "NAME")
                Assert.Null(list.SelectedValue)
            End Using
        End Sub

        ''' <summary>
        ''' Builds a grid keyed on ID with the given permission type, on a form whose handles are
        ''' created but which is not shown, and loads two unchanged rows with no child data. The
        ''' form is returned ByRef so that the caller disposes it.
        ''' </summary>
        Private Function NewGrid(permissionType As PermissionType, ByRef form As Form) As Grid
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Boolean)
            Grid_Columns.ID = New GridColumn("ID", ColumnType.Integer)
            ' Tied to the Admin group, which the constructor's table gives full access.
            Grid_Columns.Name = New GridColumn("NAME", ColumnType.Text, "Name", SecurityGroup:="Admin")
            Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 21, IsDataAction:=True)
            Dim grid As New Grid("Grid", GetType(Grid_Columns), "ID", permissionType)
            form = New Form
            form.Controls.Add(grid)
            form.CreateControl()
            Dim data As New DataTable
            data.Columns.Add("ID", GetType(Integer))
            data.Columns.Add("NAME", GetType(String))
            ' The default False means rows added without the flag read False rather than DBNull,
            ' which Field(Of Boolean) could not read in GridReportsTheRowsTheUserChanged.
            data.Columns.Add("COLUMN_HASCHANGED", GetType(Boolean)).DefaultValue = False
            data.Rows.Add(1, "Mr")
            data.Rows.Add(2, "Mrs")
            ' AcceptChanges marks the seed rows Unchanged, so that only the test's own edit counts
            ' as a change.
            data.AcceptChanges()
            grid.RefreshGrid(data, Nothing)
            Return grid
        End Function

        ''' <summary>
        ''' Editing the second row must make the grid dirty, pass that row (ID 2) to GridChanged and
        ''' flag COLUMN_HASCHANGED on it alone. The ID column, created without a caption, must not
        ''' be shown.
        ''' </summary>
        <Fact>
        Public Sub GridReportsTheRowsTheUserChanged()
            Dim form As Form = Nothing
            Dim grid As Grid = NewGrid(PermissionType.FullAccess, form)
            Dim changed As GridRow = Nothing
            AddHandler grid.GridChanged, Sub(s, row) changed = row
            ' The grid is a container; here its only DataGridView child is the view the user
            ' edits.
            Dim view As DataGridView = grid.Controls.OfType(Of DataGridView).Single()

            ' Index 1 is the second seed row, whose ID is 2.
            view.Rows(1).Cells("NAME").Value = "Ms"

            Assert.True(grid.IsDirty)
            Assert.Equal(2, changed.Value(Grid_Columns.ID))
            Assert.Equal({False, True}, grid.Data.AsEnumerable().Select(Function(r) r.Field(Of Boolean)("COLUMN_HASCHANGED")).ToArray())
            Assert.False(view.Columns("ID").Visible)
            form.Dispose()
        End Sub

        ''' <summary>
        ''' With IsInsertable set, index 2 is the empty new-row line after the two data rows. Typing
        ''' into it adds a third DataTable row in the Added state with its flag set, and the view
        ''' then shows 4 lines: three rows plus a fresh empty line.
        ''' </summary>
        <Fact>
        Public Sub TypingInTheEmptyLastLineAddsARow()
            Dim form As Form = Nothing
            Dim grid As Grid = NewGrid(PermissionType.FullAccess, form)
            grid.IsInsertable = True
            Dim view As DataGridView = grid.Controls.OfType(Of DataGridView).Single()

            view.Rows(2).Cells("NAME").Value = "Dr"

            Assert.Equal(3, grid.Data.Rows.Count)
            Assert.Equal(DataRowState.Added, grid.Data.Rows(2).RowState)
            Assert.True(grid.Data.Rows(2).Field(Of Boolean)("COLUMN_HASCHANGED"))
            Assert.Equal(4, view.Rows.Count)
            form.Dispose()
        End Sub

        ''' <summary>
        ''' A value set in code on the empty line neither adds a row nor makes the grid dirty; it is
        ''' held and applied when the user's edit creates the row, so that row gets ID 9.
        ''' </summary>
        <Fact>
        Public Sub ValueSetOnTheEmptyLineWaitsForTheUsersEdit()
            Dim form As Form = Nothing
            Dim grid As Grid = NewGrid(PermissionType.FullAccess, form)
            grid.IsInsertable = True
            Dim view As DataGridView = grid.Controls.OfType(Of DataGridView).Single()
            ' Making the empty line current is what makes grid.CurrentRow refer to it.
            view.CurrentCell = view.Rows(2).Cells("NAME")

            grid.CurrentRow.Value(Grid_Columns.ID) = 9
            Assert.Equal(2, grid.Data.Rows.Count)
            Assert.False(grid.IsDirty)
            view.Rows(2).Cells("NAME").Value = "Dr"

            Assert.Equal(9, grid.Data.Rows(2)("ID"))
            form.Dispose()
        End Sub

        ''' <summary>
        ''' The grid is given PARENTID as its widget argument, and the child view lists only the
        ''' lines whose PARENTID equals the current main row's ID; parent "2" shows "b" and "c".
        ''' </summary>
        <Fact>
        Public Sub ChildRowsOfTheCurrentRowShowUnderTheGrid()
            Tree_Columns.ID = New GridColumn("ID", ColumnType.Text, "Id")
            Tree_Columns.Child.PARENTID = New GridColumn("PARENTID", ColumnType.Text)
            Tree_Columns.Child.LINE = New GridColumn("LINE", ColumnType.Text, "Line")
            Dim grid As New Grid("Grid", GetType(Tree_Columns), "ID", initialFilter:="LINE", initialSort:="ID", widget:="PARENTID")
            Dim form As New Form
            form.Controls.Add(grid)
            form.CreateControl()
            Dim data As New DataTable
            data.Columns.Add("ID")
            data.Rows.Add("1")
            data.Rows.Add("2")
            Dim lines As New DataTable
            lines.Columns.Add("PARENTID")
            lines.Columns.Add("LINE")
            lines.Rows.Add("1", "a")
            lines.Rows.Add("2", "b")
            lines.Rows.Add("2", "c")
            grid.RefreshGrid(data, lines)
            ' Both views are children of the grid, so each is picked by a column that only it has.
            Dim view As DataGridView = grid.Controls.OfType(Of DataGridView).First(Function(v) v.Columns.Contains("ID"))
            Dim childView As DataGridView = grid.Controls.OfType(Of DataGridView).Single(Function(v) v.Columns.Contains("LINE"))

            ' Moving to the second parent row is what refreshes the child view.
            view.CurrentCell = view.Rows(1).Cells("ID")

            Assert.Equal({"b", "c"}, childView.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("LINE").Value)).ToArray())
            form.Dispose()
        End Sub

        ''' <summary>
        ''' The value 2 differs from its name "Zero", so the assertion shows that the cell displays
        ''' the looked-up NAME rather than the stored value. This grid is never placed on a form.
        ''' </summary>
        <Fact>
        Public Sub ListColumnShowsTheNameOfItsValue()
            Combo_Columns.TypeID = New GridColumn("TYPEID", ColumnType.ComboBox, "Type", DropDownValueMember:="ID", DropDownDisplayMember:="NAME")
            Dim grid As New Grid("Grid", GetType(Combo_Columns), "TYPEID")
            Dim types As New DataTable
            types.Columns.Add("ID", GetType(Integer))
            types.Columns.Add("NAME", GetType(String))
            types.Rows.Add(2, "Zero")
            grid.SetComboData(Combo_Columns.TypeID, types)
            Dim data As New DataTable
            data.Columns.Add("TYPEID", GetType(Integer))
            data.Rows.Add(2)
            grid.RefreshGrid(data)
            Dim view As DataGridView = grid.Controls.OfType(Of DataGridView).Single()

            Assert.Equal("Zero", view.Rows(0).Cells("TYPEID").FormattedValue)
        End Sub

        ''' <summary>
        ''' The event must be raised on every edit start, including a second edit of the same combo
        ''' column, and for the Boolean column too.
        ''' </summary>
        <Fact>
        Public Sub EveryCellEditStartRaisesCellEditorInitialised()
            Combo_Columns.TypeID = New GridColumn("TYPEID", ColumnType.ComboBox, "Type", DropDownValueMember:="ID", DropDownDisplayMember:="NAME")
            Combo_Columns.IsActive = New GridColumn("ISACTIVE", ColumnType.Boolean, "Active?")
            Dim grid As New Grid("Grid", GetType(Combo_Columns), "TYPEID")
            Dim form As New Form
            form.Controls.Add(grid)
            form.CreateControl()
            Dim data As New DataTable
            data.Columns.Add("TYPEID", GetType(Integer))
            data.Columns.Add("ISACTIVE", GetType(Boolean))
            data.Rows.Add(2, False)
            grid.RefreshGrid(data)
            Dim started As New List(Of String)
            AddHandler grid.CellEditorInitialised, Sub(s, column, row) started.Add(column.ColumnName)
            Dim view As DataGridView = grid.Controls.OfType(Of DataGridView).Single()

            For Each name As String In {"TYPEID", "ISACTIVE", "TYPEID"}
                view.CurrentCell = view.Rows(0).Cells(name)
                ' BeginEdit(False) starts editing without selecting the contents, and EndEdit
                ' commits it, so the next change of CurrentCell starts a new edit.
                view.BeginEdit(False)
                view.EndEdit()
            Next

            Assert.Equal({"TYPEID", "ISACTIVE", "TYPEID"}, started)
            form.Dispose()
        End Sub

        ''' <summary>
        ''' The read-only permission overrides IsInsertable, even though IsInsertable is set to True
        ''' after the grid is built. Names are locked, the data-action button column is hidden and
        ''' there is no add line.
        ''' </summary>
        <Fact>
        Public Sub ReadOnlyGridLocksCellsAndHidesDataActions()
            Dim form As Form = Nothing
            Dim grid As Grid = NewGrid(PermissionType.ReadOnly, form)
            grid.IsInsertable = True
            Dim view As DataGridView = grid.Controls.OfType(Of DataGridView).Single()

            Assert.True(view.Columns("NAME").ReadOnly)
            Assert.False(view.Columns("GRID_DELETEBUTTON").Visible)
            Assert.False(view.AllowUserToAddRows)
            form.Dispose()
        End Sub
    End Class
End Namespace
