Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings

Namespace Layout.Tabs
    ''' <summary>
    ''' A screen's tabs: the tab dock (the control placed in the screen's layout) with one page per
    ''' Tab, in the order given, starting on the default tab. Selecting a tab in code never raises
    ''' TabChanged; the user's selection, SelectNext, SelectPrevious and SelectDefaultTab (unless
    ''' initialising) do, when the tab changes and events are not suppressed (WFSV.IsSuppressEvents).
    ''' </summary>
    Public Class TabStrip

        Private ReadOnly _tabs As List(Of Tab)
        Private ReadOnly _defaultTabName As String
        Private ReadOnly _tabDock As TabDockControl
        Private _isSelectingInCode As Boolean = False
        Private _isDrawingSuspended As Boolean = False
        Private ReadOnly _pages As New Dictionary(Of Tab, TabPage)

        Public Event TabChanged As EventHandler

        Public Sub New(tabs As List(Of Tab), defaultTabName As String)
            _tabs = New List(Of Tab)(tabs)
            _defaultTabName = defaultTabName
            _tabDock = New TabDockControl With {.Dock = DockStyle.Fill, .Margin = New Padding(0), .Padding = New Point(12, 4)}

            For Each t As Tab In _tabs
                AddPage(t)
            Next

            ' The strip starts on its default tab.
            SelectTab(_defaultTabName)

            AddHandler _tabDock.Selecting, AddressOf TabDock_Selecting
            AddHandler _tabDock.SelectedIndexChanged, AddressOf TabDock_SelectedIndexChanged
        End Sub

#Region " Properties "

        ''' <summary>
        ''' The control that shows the tabs, placed in the screen's layout.
        ''' </summary>
        Public ReadOnly Property TabDock As TabControl
            Get
                Return _tabDock
            End Get
        End Property

        Public ReadOnly Property Tabs As List(Of Tab)
            Get
                Return _tabs
            End Get
        End Property

        ''' <summary>
        ''' The name of the selected tab, or Nothing when no tab is shown.
        ''' </summary>
        Public ReadOnly Property SelectedTab As String
            Get
                If _tabDock.SelectedTab Is Nothing Then Return Nothing
                Return _tabDock.SelectedTab.Name
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Shows the panel as the content of the named tab, replacing what it showed before. A
        ''' name the strip does not know adds a tab of that name.
        ''' </summary>
        Public Sub AddTabToTabDock(tabName As String, panel As Control)
            Dim t As Tab = FindTab(tabName)
            If t Is Nothing Then
                t = New Tab With {.Name = tabName, .Caption = tabName}
                _tabs.Add(t)
                AddPage(t)
            End If

            Dim page As TabPage = GetPage(t)
            page.SuspendLayout()
            page.Controls.Clear()
            panel.Dock = DockStyle.Fill
            page.Controls.Add(panel)
            page.ResumeLayout()
        End Sub

        Public Sub SetCaption(tabName As String, caption As String)
            Dim t As Tab = FindTab(tabName)
            If t Is Nothing Then Exit Sub

            If t.Caption <> caption Then t.Caption = caption
            GetPage(t).Text = caption
        End Sub

        ''' <summary>
        ''' Selects the named tab without raising TabChanged. A hidden tab or unknown name is
        ''' ignored.
        ''' </summary>
        Public Sub SelectTab(tabName As String)
            Dim t As Tab = FindTab(tabName)
            If t Is Nothing OrElse t.IsHidden Then Exit Sub

            SelectPageInCode(GetPage(t))
        End Sub

        ''' <summary>
        ''' Goes back to the default tab. While a screen initialises (initialise = True) this is
        ''' silent; otherwise TabChanged is raised when this moves to another tab.
        ''' </summary>
        Public Sub SelectDefaultTab(Optional initialise As Boolean = False)
            Dim previousTab As String = SelectedTab
            SelectTab(_defaultTabName)

            If Not initialise AndAlso previousTab <> SelectedTab Then OnTabChanged()
        End Sub

        Public Sub SelectNext()
            SelectByStep(1)
        End Sub

        Public Sub SelectPrevious()
            SelectByStep(-1)
        End Sub

        ''' <summary>
        ''' Stops the tab dock from laying out until ResumeDrawing. Calls do not nest: one
        ''' ResumeDrawing ends any number of SuspendDrawing calls.
        ''' </summary>
        Public Sub SuspendDrawing()
            If _isDrawingSuspended Then Exit Sub
            _isDrawingSuspended = True
            _tabDock.SuspendLayout()
        End Sub

        Public Sub ResumeDrawing()
            If Not _isDrawingSuspended Then Exit Sub
            _isDrawingSuspended = False
            _tabDock.ResumeLayout(True)
            _tabDock.Invalidate(True)
        End Sub

        ''' <summary>
        ''' Hands the tab-switching keys (the WFSV next and previous tab keys) to the screen's
        ''' SelectNext and SelectPrevious instead of the tab dock's own handling.
        ''' </summary>
        Public Sub UseCustomKeyHandlers(configuration As Configuration)
            _tabDock.Configuration = configuration
        End Sub

        ''' <summary>
        ''' Shows, hides or locks the tab's page as the tab's permission says. A selected tab that
        ''' becomes hidden gives way to the default tab.
        ''' </summary>
        Friend Sub ApplyTabState(t As Tab)
            Dim page As TabPage = GetPage(t)
            If page Is Nothing Then Exit Sub

            If t.IsHidden Then
                If _tabDock.TabPages.Contains(page) Then
                    Dim wasSelected As Boolean = _tabDock.SelectedTab Is page
                    _tabDock.TabPages.Remove(page)
                    If wasSelected Then SelectDefaultTab(True)
                End If
            ElseIf Not _tabDock.TabPages.Contains(page) Then
                ' Put back at its place among the shown tabs.
                Dim index As Integer = 0
                For Each other As Tab In _tabs
                    If other Is t Then Exit For
                    If _tabDock.TabPages.Contains(GetPage(other)) Then index += 1
                Next
                _isSelectingInCode = True
                Try
                    _tabDock.TabPages.Insert(index, page)
                Finally
                    _isSelectingInCode = False
                End Try
            End If

            page.ForeColor = If(t.IsSelectable, SystemColors.ControlText, SystemColors.GrayText)
        End Sub

#Region " Private "

        Private Sub AddPage(t As Tab)
            t.TabStrip = Me
            Dim page As New TabPage With {.Name = t.Name, .Text = t.Caption, .Padding = New Padding(0), .Margin = New Padding(0), .UseVisualStyleBackColor = True}
            _pages.Add(t, page)
            _tabDock.TabPages.Add(page)
        End Sub

        Private Function FindTab(tabName As String) As Tab
            Return _tabs.FirstOrDefault(Function(t) t.Name = tabName)
        End Function

        ''' <summary>
        ''' A tab's page, also while it is hidden (out of the dock).
        ''' </summary>
        Private Function GetPage(t As Tab) As TabPage
            If t Is Nothing OrElse Not _pages.ContainsKey(t) Then Return Nothing
            Return _pages(t)
        End Function

        Private Sub SelectPageInCode(page As TabPage)
            If page Is Nothing OrElse _tabDock.SelectedTab Is page Then Exit Sub

            _isSelectingInCode = True
            Try
                _tabDock.SelectedTab = page
            Finally
                _isSelectingInCode = False
            End Try
        End Sub

        ''' <summary>
        ''' Moves to the next (or previous) shown and selectable tab, wrapping round, and raises
        ''' TabChanged when the tab changes.
        ''' </summary>
        Private Sub SelectByStep(direction As Integer)
            Dim count As Integer = _tabDock.TabPages.Count
            If count < 2 Then Exit Sub

            Dim index As Integer = _tabDock.SelectedIndex
            For i As Integer = 1 To count - 1
                Dim candidate As TabPage = _tabDock.TabPages(((index + direction * i) Mod count + count) Mod count)
                If FindTab(candidate.Name).IsSelectable Then
                    SelectPageInCode(candidate)
                    OnTabChanged()
                    Exit Sub
                End If
            Next
        End Sub

        Private Sub OnTabChanged()
            If WFSV.IsSuppressEvents Then Exit Sub
            RaiseEvent TabChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub TabDock_Selecting(sender As Object, e As TabControlCancelEventArgs)
            If _isSelectingInCode OrElse e.TabPage Is Nothing Then Exit Sub

            ' The user may not go to a read-only or disabled tab.
            Dim t As Tab = FindTab(e.TabPage.Name)
            If t IsNot Nothing AndAlso Not t.IsSelectable Then e.Cancel = True
        End Sub

        Private Sub TabDock_SelectedIndexChanged(sender As Object, e As EventArgs)
            If _isSelectingInCode Then Exit Sub
            OnTabChanged()
        End Sub

#End Region

        ''' <summary>
        ''' The tab dock: a tab control whose tab-switching keys go to the screen once
        ''' UseCustomKeyHandlers has been called.
        ''' </summary>
        Private Class TabDockControl
            Inherits TabControl

            Public Property Configuration As Configuration

            Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
                If Configuration IsNot Nothing Then
                    If keyData = (WFSV.NextTabKeys Or WFSV.NextTabModifiers) Then
                        Configuration.SelectNext()
                        Return True
                    ElseIf keyData = (WFSV.PrevTabKeys Or WFSV.PrevTabModifiers) Then
                        Configuration.SelectPrevious()
                        Return True
                    End If
                End If

                Return MyBase.ProcessCmdKey(msg, keyData)
            End Function

            Protected Overrides Sub OnKeyDown(ke As KeyEventArgs)
                ' Ctrl+PageUp/PageDown would switch tabs past the screen's rules.
                If Configuration IsNot Nothing AndAlso ke.Control AndAlso (ke.KeyCode = Keys.PageUp OrElse ke.KeyCode = Keys.PageDown OrElse ke.KeyCode = Keys.Tab) Then
                    ke.Handled = True
                    Exit Sub
                End If
                MyBase.OnKeyDown(ke)
            End Sub
        End Class

    End Class
End Namespace
