' Hosts the application's tabbed screens and modal dialogs in a docking control, and routes
' navigation, keyboard shortcuts and layout changes to each screen's Configuration. OpenScreen and
' OpenDialog either create a Configuration from its type or reuse one cached under the type's full
' name, then initialise, show and post-show it. The cache is held at 40 entries by evicting the
' least recently opened, preferring screens that are not docked. Open dialogs sit on a shared
' stack whose top is the current dialog; that top owns the next dialog and holds off idle
' navigation and activation refreshes. A navigation stored in NextScreenNavigation opens on the
' next Application.Idle once no dialog is open, and IsModal blocks tab closing, docking changes,
' context-menu actions and application close.
Imports System.Collections.Concurrent
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Docking
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Menu
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Models
Imports System.Runtime.CompilerServices

Namespace Base

    Partial Public MustInherit Class MainForm

        Private Const STATUS_BAR_TIMER_INTERVAL As Integer = 60000     '60000 milliseconds = 1 minute

        ''' <summary>
        ''' Upper bound on cached configurations. RemoveReuseableScreen evicts one entry before each
        ''' Add once the count reaches this value, so OpenScreen and OpenDialog never grow the
        ''' dictionary past 40 entries.
        ''' </summary>
        Private Const REUSEABLE_SCREEN_LIST_LIMIT As Integer = 40

        ''' <summary>
        ''' Widths of the left panel in its expanded and collapsed states. MIN_HEIGHT is the height
        ''' passed with either width when CollapseLeftMenu or ExpandLeftMenu resizes the panel.
        ''' </summary>
        Private Const EXPANDED_MENU_PANEL_WIDTH As Integer = 200
        Private Const COLLAPSED_MENU_PANEL_WIDTH As Integer = 38
        Private Const MIN_HEIGHT As Integer = 768

        ''' <summary>
        ''' Created with a one-minute interval in SetupScreen but not started there. A
        ''' System.Timers.Timer stays disabled until Start is called or Enabled is set.
        ''' </summary>
        Protected statusBarTimer As System.Timers.Timer

        ''' <summary>
        ''' Set by DockStateChanging when a window that is not already floating goes through a state
        ''' change that is not cancelled. DockStateChanged reads it to maximize the new floating
        ''' form and then always clears it.
        ''' </summary>
        Private _isDraggedFromDock As Boolean = False

        ''' <summary>
        ''' Screen and dialog configurations, keyed by the configuration type's full name. Docked
        ''' windows are created with that same name, which is why the active window's Name works as
        ''' a key in PassThroughKeyDown, SuspendDrawing and the other lookups. CloseScreen only
        ''' hides a window, so its entry stays here for reuse.
        ''' </summary>
        Private ReadOnly _reuseableScreenList As New Dictionary(Of String, Configuration)

        ''' <summary>
        ''' Win32 entry points that SelectApplicationWindow uses to show and focus the process's
        ''' main window. Handles are declared as Integer, so callers cast the IntPtr down.
        ''' </summary>
        Public Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hwnd As Integer) As Integer
        Public Declare Function ShowWindow Lib "user32.dll" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer

        Public MustOverride Sub LogHandledWindowsException(ByVal eventName As String, ByVal userErrorMessage As String, Optional ByVal parameterText As String = Nothing, Optional ByVal ex As Exception = Nothing)

        ''' <summary>
        ''' Shared stack of open modal dialogs. ConcurrentStack enumerates from the most recently
        ''' pushed item, so First is the top, the dialog currently in front. OpenDialog pushes just
        ''' before ShowDialog, and DeregisterOpenDialog pops the top.
        ''' </summary>
        Private Shared ReadOnly _openDialogs As New ConcurrentStack(Of DialogForm)

#Region " Properties "

        ''' <summary>
        ''' While True, the tab context menu is disabled, docking changes and tab closes are
        ''' cancelled, and the close, next and previous tab shortcuts are not processed. Application
        ''' close is also refused unless IsAutoLogOutInProgress is True.
        ''' </summary>
        Public Property IsModal As Boolean = False

        ''' <summary>
        ''' Lets OnFormClosing go past the unsaved-changes check even while IsModal is True.
        ''' </summary>
        Public Property IsAutoLogOutInProgress As Boolean = False

        Public Shared Property DialogIcon As Icon

        ''' <summary>
        ''' Gets the currently open top-level form.
        ''' </summary>
        Public ReadOnly Property CurrentForm As Form
            Get
                ' FindForm on a form returns that form itself. With a dialog open, the top dialog
                ' is therefore the current form, so a dialog opened from another dialog is owned
                ' by it rather than by the main form.
                If CurrentDialog IsNot Nothing Then
                    Return CurrentDialog.FindForm()
                Else
                    Return Me.FindForm()
                End If
            End Get
        End Property

        Public ReadOnly Property CurrentDialog As DialogForm
            Get
                ' Checking IsEmpty first keeps First from throwing on an empty stack.
                If _openDialogs.IsEmpty Then
                    Return Nothing
                Else
                    Return _openDialogs.First
                End If
            End Get
        End Property

        ''' <summary>
        ''' Stores a navigation request to load the next screen after the current PostScreen event is completed. Only
        ''' used when in the context of a previous stack request.
        ''' </summary>
        Public Property NextScreenNavigation As NavigationItem = Nothing

#End Region

        ''' <summary>
        ''' App.MainForm is assigned in the constructor, so it points at this instance before OnLoad
        ''' or SetupScreen run. The filter-panel helpers below reach the dock through App.MainForm
        ''' and rely on this.
        ''' </summary>
        Protected Sub New()
            MyBase.New()

            ' Assign this instance to the Application class. This prevents the need for casting:
            App.MainForm = Me
        End Sub

        Public Sub SetupScreen()

            ' The interval is 60000 ms. The timer is created here but not started.
            statusBarTimer = New System.Timers.Timer With {.Interval = STATUS_BAR_TIMER_INTERVAL}

            ' Each context-menu handler is removed before it is added, so there is a single
            ' subscription per event even when SetupScreen runs again.
            RemoveHandler _ScreenDock.GetService(Of ContextMenuService).ContextMenuDisplaying, AddressOf ContextMenuDisplaying
            AddHandler _ScreenDock.GetService(Of ContextMenuService).ContextMenuDisplaying, AddressOf ContextMenuDisplaying
            ' Application_Idle is the point where a queued NextScreenNavigation gets opened.
            AddHandler Application.Idle, AddressOf Application_Idle

            RemoveHandler _ScreenDock.GetService(Of ContextMenuService).ContextMenuItemClicked, AddressOf ContextMenuClicked
            AddHandler _ScreenDock.GetService(Of ContextMenuService).ContextMenuItemClicked, AddressOf ContextMenuClicked
        End Sub


        ''' <summary>
        ''' Handles the two custom close entries of the tab context menu. Any other item name falls
        ''' through with no action here.
        ''' </summary>
        Private Sub ContextMenuClicked(ByVal sender As Object, ByVal e As ContextMenuItemClickEventArgs)

            Select Case e.Item.Name
                Case "CloseAll"
                    ' Drawing is suspended around the bulk close so the dock repaints once, in
                    ' Refresh, instead of after each window.
                    _ScreenDock.SuspendDrawing()
                    _ScreenDock.CloseAllWindows()
                    _ScreenDock.ResumeDrawing()
                    _ScreenDock.Refresh()

                    Exit Sub

                Case "CloseAllButThis"

                    _ScreenDock.SuspendDrawing()
                    ' Walking from the last index down means that removing the window at index i
                    ' cannot shift the windows still to be visited. Every window except the
                    ' clicked one goes through CloseScreen, which hides it and keeps its
                    ' configuration cached. The cast expects each dock window to be a
                    ' ScreenWindow.
                    For i As Integer = _ScreenDock.DockWindows.Count - 1 To 0 Step -1
                        If _ScreenDock.DockWindows(i).Name <> e.DockWindow.Name Then
                            CloseScreen(CType(_ScreenDock.DockWindows(i), ScreenWindow).Configuration)
                        End If
                    Next
                    _ScreenDock.ResumeDrawing()
                    _ScreenDock.Refresh()

                    Exit Sub

            End Select

        End Sub

        ''' <summary>
        ''' Trims the tab-strip context menu before it is shown. Menus for the dock itself are left
        ''' unchanged.
        ''' </summary>
        Private Sub ContextMenuDisplaying(ByVal sender As Object, ByVal e As ContextMenuDisplayingEventArgs)

            Dim menuItemBase As RadMenuItemBase

            ' Check if the context menu is about to be shown for a tab item (in other cases, the shown context menu is for the screendock).
            If e.MenuType = ContextMenuType.DockWindow Then

                ' Check if the screendock is in the tabbed mode.
                If TypeOf e.DockWindow.DockTabStrip Is DocumentTabStrip Then

                    ' Each item gets three independent checks. The close-all entries collapse when
                    ' only one window is docked, the tab-group entries and separators always
                    ' collapse, and with IsModal every item is disabled.
                    For i = 0 To e.MenuItems.Count - 1

                        ' Get an easy reference to the current item
                        menuItemBase = e.MenuItems(i)

                        ' disable the CloseAll items when there is only 1 item in the dock
                        If _ScreenDock.DockWindows.Count = 1 AndAlso
                            (menuItemBase.Name = "CloseAll" Or
                            menuItemBase.Name = "CloseAllButThis") Then

                            menuItemBase.Visibility = ElementVisibility.Collapsed

                        End If

                        ' hide menu options to Tab right/left/up/down, and separators
                        If (menuItemBase.Name = "NewHTabGroup" OrElse
                            menuItemBase.Name = "NewVTabGroup") OrElse
                            TypeOf menuItemBase Is RadMenuSeparatorItem Then

                            menuItemBase.Visibility = ElementVisibility.Collapsed

                        End If

                        ' If there is a modal screen open the disable everything in the context menu
                        If IsModal Then
                            menuItemBase.Enabled = False
                        End If

                    Next i

                End If
            End If

        End Sub

        ''' <summary>
        ''' Runs whenever the message queue empties. OpenDialog and OpenScreen both clear
        ''' NextScreenNavigation before doing anything else, so each stored request is acted on
        ''' once. Opening a dialog blocks here until ShowDialog returns.
        ''' </summary>
        Private Sub Application_Idle(ByVal sender As Object, ByVal e As EventArgs)
            ' Checks whether a next screen navigation has been stacked, and opens the screen, if it exists and if the
            ' OnPostScreen method has been completed on the current configuration.
            If NextScreenNavigation IsNot Nothing AndAlso CurrentDialog Is Nothing Then
                If NextScreenNavigation.IsDialog Then
                    OpenDialog(NextScreenNavigation.ConfigurationType, NextScreenNavigation.SpawnParameters)

                    ' If NextScreenNavigation is still Nothing after the dialog closes, the dialog
                    ' queued no further navigation, so the screen behind it is refreshed to show
                    ' what the dialog changed. If another navigation was queued, no refresh
                    ' happens and the next idle pass opens it.
                    If NextScreenNavigation Is Nothing AndAlso _ScreenDock.ActiveWindow IsNot Nothing Then
                        CType(_ScreenDock.ActiveWindow, ScreenWindow).Configuration.Refresh()
                    End If
                Else
                    OpenScreen(NextScreenNavigation.ConfigurationType, NextScreenNavigation.SpawnParameters)
                End If

            End If
        End Sub

        ''' <summary>
        ''' The form is made invisible on load. The theme package is then loaded from an embedded
        ''' resource, made the application-wide theme, and applied to this form's existing controls.
        ''' </summary>
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)

            MyBase.OnLoad(e)

            'Hide form
            Me.Visible = False

            'disable double click on tabbed windows.
            ScreenDock.RootElement.DoubleClickEnabled = False

            Telerik.WinControls.ThemeResolutionService.LoadPackageResource("RalnoRo.WinForms.CustomOffice2010Silver.tssp")
            Telerik.WinControls.ThemeResolutionService.ApplicationThemeName = "CustomOffice2010Silver"

            Telerik.WinControls.ThemeResolutionService.ApplyThemeToControlTree(Me, "CustomOffice2010Silver")
        End Sub

        ''' <summary>
        ''' Changes to Floating or Docked are always cancelled, and every change is cancelled while
        ''' IsModal. Other target states go ahead.
        ''' </summary>
        Private Sub DockStateChanging(ByVal sender As Object, ByVal e As Telerik.WinControls.UI.Docking.DockStateChangingEventArgs) Handles ScreenDock.DockStateChanging

            If IsModal Then
                e.Cancel = True
            Else
                If e.NewDockState = DockState.Floating Or e.NewDockState = DockState.Docked Then
                    e.Cancel = True
                Else
                    ' Only a window that is not already floating counts as dragged out of the
                    ' dock. DockStateChanged consumes this flag.
                    If ScreenDock.ActiveWindow IsNot Nothing Then
                        If ScreenDock.ActiveWindow.FloatingParent Is Nothing Then
                            _isDraggedFromDock = True
                        End If
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Tab strip styling is reapplied after each dock-state change, because moving a window can
        ''' produce a tab strip that InitialiseTabStrip has not yet styled.
        ''' </summary>
        Private Sub DockStateChanged(ByVal sender As Object, ev As EventArgs)
            'Setup tabstrips every time a window is moved/dragged/docked
            SetupTabStrips()

            ' A floating form gets the main form's icon and title and snaps to screen edges. It is
            ' maximized only when the change began from a docked window.
            If Not ScreenDock.ActiveWindow.FloatingParent Is Nothing Then

                'Add main form icon for undocked screens
                ScreenDock.ActiveWindow.FloatingParent.Icon = Me.Icon
                ScreenDock.ActiveWindow.FloatingParent.Text = WFSV.AppTitle
                ScreenDock.ActiveWindow.FloatingParent.SnapToScreen = True

                If _isDraggedFromDock Then
                    CType(ScreenDock.ActiveWindow.FloatingParent, Telerik.WinControls.UI.RadForm).WindowState = FormWindowState.Maximized
                End If

            End If

            ' Cleared on every pass, so a later change that DockStateChanging did not flag never
            ' maximizes.
            _isDraggedFromDock = False

        End Sub

        ''' <summary>
        ''' Forwards F1 to F12, Alt+L, Alt+F, Alt+C, Alt+S and Control with the configured close-tab
        ''' key to PassThroughKeyDown. All other keys are left to the focused control.
        ''' </summary>
        Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
            If e.KeyCode = Keys.F1 Or e.KeyCode = Keys.F2 Or e.KeyCode = Keys.F3 Or e.KeyCode = Keys.F4 Or e.KeyCode = Keys.F5 Or
                e.KeyCode = Keys.F6 Or e.KeyCode = Keys.F7 Or e.KeyCode = Keys.F8 Or e.KeyCode = Keys.F9 Or e.KeyCode = Keys.F10 Or
                e.KeyCode = Keys.F11 Or e.KeyCode = Keys.F12 Or (e.KeyCode = Keys.L And e.Alt) Or (e.KeyCode = Keys.F And e.Alt) Or
                (e.KeyCode = Keys.C And e.Alt) Or (e.KeyCode = Keys.S And e.Alt) Or (e.KeyCode = WFSV.CloseTabKeys And e.Control) Then
                PassThroughKeyDown(e)
            End If

        End Sub

        ''' <summary>
        ''' The base call raises FormClosing before this check runs. An IsModal screen cancels the
        ''' close unless an auto log-out is under way; otherwise every docked window is closed.
        ''' </summary>
        Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
            MyBase.OnFormClosing(e)

            If IsModal AndAlso Not IsAutoLogOutInProgress Then
                MessageBoxHelper.ShowOK($"There are unsaved changes on the current screen.{vbCrLf}Please Save or Cancel changes before closing the application.", False)
                e.Cancel = True
            Else

                CloseAllScreens()

            End If
        End Sub

#Region " Left Menu Expand/Collapse "

        ''' <summary>
        ''' Like ExpandLeftMenu itself, the click does nothing unless the auto-collapse setting is
        ''' on.
        ''' </summary>
        Public Sub MenuExpandButton_Click() Handles MenuExpandButton.Click
            ExpandLeftMenu()
        End Sub

#End Region


#Region " Form Events "

        ''' <summary>
        ''' The private SuspendDrawing and ResumeDrawing pair up around a user resize, so layout
        ''' runs once when the resize ends.
        ''' </summary>
        Private Sub ResizeBegin(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ResizeBegin
            SuspendDrawing()
        End Sub

        Private Sub ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ResizeEnd
            ResumeDrawing()
        End Sub

        ''' <summary>
        ''' Empty here. OpenDialog calls it after a failure with the screen name it derived, and the
        ''' caller-info attributes fill filePath and methodName from the calling site.
        ''' </summary>
        Public Overridable Sub ScreenCriticalError(ByVal configuration As Configuration,
                                        Optional ByVal screenName As String = Nothing,
                                        <CallerFilePath()> Optional filePath As String = Nothing,
                                        <CallerMemberName()> Optional methodName As String = Nothing)

        End Sub

#End Region

#Region " Keyboard Pass through "

        ''' <summary>
        ''' Pass raw keyboard key presses from the Main Form's Key Down event directly to the specific screen configuration for further processing.
        ''' </summary>
        Public Sub PassThroughKeyDown(key As KeyEventArgs)

            ' The active window's name is its cache key. Any key other than Control plus the
            ' close-tab key goes to the screen's own KeyDown and is marked handled. The tab
            ' shortcuts below are therefore only examined for that combination.
            If _ScreenDock.ActiveWindow IsNot Nothing AndAlso _reuseableScreenList.ContainsKey(_ScreenDock.ActiveWindow.Name) Then
                Dim scr As Configuration = _reuseableScreenList.Item(_ScreenDock.ActiveWindow.Name)

                If scr IsNot Nothing Then
                    If Not (key.KeyCode = WFSV.CloseTabKeys And key.Control) Then
                        scr.KeyDown(key)
                        key.Handled = True
                        Return
                    End If
                End If

                ' With IsModal set, no tab shortcut applies.
                If IsModal = True Then
                    Return
                End If

                ' A shortcut matches only when each of Control, Shift and Alt is pressed exactly
                ' as its flag is set in the configured modifiers, and the key code matches. With
                ' modifiers of Control alone, Control+key matches but Control+Shift+key does not.
                If key.Control = ((WFSV.CloseTabModifiers And Keys.Control) = Keys.Control) AndAlso
                    key.Shift = ((WFSV.CloseTabModifiers And Keys.Shift) = Keys.Shift) AndAlso
                    key.Alt = ((WFSV.CloseTabModifiers And Keys.Alt) = Keys.Alt) AndAlso
                    WFSV.CloseTabKeys = key.KeyCode Then

                    If TypeOf _ScreenDock.ActiveWindow Is ScreenWindow Then

                        ' Process all windows events first (Stop anything reopening a screen via and event from firing)
                        Application.DoEvents()

                        CloseScreen(scr)

                    End If
                End If

                If key.Control = ((WFSV.NextTabModifiers And Keys.Control) = Keys.Control) AndAlso
                    key.Shift = ((WFSV.NextTabModifiers And Keys.Shift) = Keys.Shift) AndAlso
                    key.Alt = ((WFSV.NextTabModifiers And Keys.Alt) = Keys.Alt) AndAlso
                        WFSV.NextTabKeys = key.KeyCode Then

                    scr.SelectNext()

                End If

                If key.Control = ((WFSV.PrevTabModifiers And Keys.Control) = Keys.Control) AndAlso
                     key.Shift = ((WFSV.PrevTabModifiers And Keys.Shift) = Keys.Shift) AndAlso
                     key.Alt = ((WFSV.PrevTabModifiers And Keys.Alt) = Keys.Alt) AndAlso
                         WFSV.PrevTabKeys = key.KeyCode Then

                    scr.SelectPrevious()

                End If
            End If
        End Sub

#End Region

#Region " Screen opening / closing "

        ''' <summary>
        ''' Opens a screen.
        ''' </summary>
        ''' <param name="spawnParameters">Spawn parameters to pass to the configuration/view/controller</param>
        Public Sub OpenScreen(ByVal configurationType As Type, ByVal spawnParameters As ISpawnParameters, Optional ByVal isMenuRequest As Boolean = False)
            ' isNewScreen marks a configuration built during this call. Only such a configuration
            ' gets ApplyInitialPermissions.
            Dim config As Configuration = Nothing
            Dim isNewScreen As Boolean = False
            ' The hourglass and suspended drawing are undone in Finally, which runs on every exit,
            ' including the early Exit Sub paths.
            MousePointerHelper.ShowUIHourGlass()
            ' Prevents flickering
            _ScreenDock.SuspendDrawing()
            Try
                ' Reset the next screen to Nothing, otherwise it will be triggered again.
                NextScreenNavigation = Nothing

                ' When the screen is already docked, a menu request only stamps LastOpened and
                ' selects the tab. It leaves config as Nothing, so Finally neither resumes its tab
                ' strip nor calls PostShowScreen. Any other request re-initialises the live
                ' configuration with the new spawn parameters.
                If IsScreenOpen(configurationType.FullName) Then

                    If isMenuRequest = True Then
                        Me._reuseableScreenList.Item(configurationType.FullName).LastOpened = Now
                        Me._ScreenDock.DockWindows.Item(configurationType.FullName).Select()
                        Exit Sub
                    Else
                        config = Me._reuseableScreenList.Item(configurationType.FullName)
                        ' IgnoreChangedEvent stops OnActiveWindowChanged from refreshing screens
                        ' for dock changes this code makes. LastScreen records the tab that was
                        ' active before.
                        ScreenDock.IgnoreChangedEvent = True
                        If _ScreenDock.ActiveWindow IsNot Nothing Then
                            _ScreenDock.LastScreen = _ScreenDock.ActiveWindow.Name
                        End If
                        config.IsAborted = False
                        config.Initialise(spawnParameters)
                        config.LastOpened = Now
                        ScreenDock.IgnoreChangedEvent = False
                    End If

                End If
                ' When the screen is not docked, a cached configuration is re-initialised and
                ' reused. Otherwise a new one is created through the type's parameterless
                ' constructor.
                If config Is Nothing Then

                    If Me._reuseableScreenList.ContainsKey(configurationType.FullName) Then
                        config = Me._reuseableScreenList.Item(configurationType.FullName)
                        ScreenDock.IgnoreChangedEvent = True
                        config.IsAborted = False
                        config.Initialise(spawnParameters)

                        config.LastOpened = Now
                        ScreenDock.IgnoreChangedEvent = False
                    Else

                        config = CType(Activator.CreateInstance(configurationType), Configuration)

                        ScreenDock.IgnoreChangedEvent = True

                        config.Initialise(spawnParameters)

                        ' A new configuration that aborts during Initialise is not cached and gets
                        ' no window. Finally then skips PostShowScreen because IsAbortAndClose is
                        ' True.
                        If config.IsAbortAndClose Then
                            Exit Sub
                        End If

                        config.LastOpened = Now
                        ScreenDock.IgnoreChangedEvent = False

                        ' The window is named after the type's full name, matching its cache key,
                        ' and hosts the configuration's view filling it.
                        config.ScreenWindow = New ScreenWindow(configurationType.FullName, config.ScreenTitle) With {.ScreenPanel = config.GetScreenView, .Configuration = config}

                        ' Eviction runs before Add so the cache stays within
                        ' REUSEABLE_SCREEN_LIST_LIMIT.
                        RemoveReuseableScreen()

                        Me._reuseableScreenList.Add(configurationType.FullName, config)
                        config.ScreenWindow.ScreenPanel.Dock = DockStyle.Fill

                        config.ScreenWindow.Controls.Add(config.ScreenWindow.ScreenPanel)

                        isNewScreen = True

                    End If

                End If

                ' A reused configuration whose window is not docked is added back to the dock
                ' here. A screen that is still docked skips this step and is only activated.
                If Not IsScreenOpen(config.ScreenWindow.Name) Then
                    ' Only add a touched window to splitscreens.
                    _ScreenDock.IgnoreChangedEvent = True
                    If Not _ScreenDock.ActiveWindow Is Nothing Then
                        _ScreenDock.LastScreen = _ScreenDock.ActiveWindow.Name
                    End If

                    Me._ScreenDock.AddDocument(config.ScreenWindow)

                    SetupTabStrips()

                    _ScreenDock.IgnoreChangedEvent = False
                End If

                ' Activation happens under IgnoreChangedEvent so OnActiveWindowChanged does not
                ' refresh the screen this call is already showing.
                _ScreenDock.IgnoreChangedEvent = True
                Me._ScreenDock.ActivateWindow(config.ScreenWindow)
                _ScreenDock.IgnoreChangedEvent = False

                config.SelectInitialControl()

                If isNewScreen = True Then
                    ' Apply the initial permissions and refresh when created
                    config.ApplyInitialPermissions()
                End If

                ' Show the screen
                config.ShowScreen()

            Finally
                ' Each null check guards the next member access before this window's tab strip
                ' drawing is resumed.
                MousePointerHelper.HideUIHourGlass()

                If Not config Is Nothing AndAlso Not config.ScreenWindow Is Nothing AndAlso Not config.ScreenWindow.DockTabStrip Is Nothing Then
                    config.ScreenWindow.DockTabStrip.ResumeDrawing()
                End If

                Me._ScreenDock.ResumeDrawing()
                ScreenDock.Refresh()

                ' CollapseLeftMenu checks the same setting again, and also returns when the
                ' expanded panel is already hidden.
                If WFSV.IsAutoCollapseLeftMenu = True Then
                    CollapseLeftMenu()
                End If

                ' PostShowScreen runs after drawing resumes, and only for a configuration that did
                ' not abort.
                If config IsNot Nothing AndAlso Not config.IsAbortAndClose Then
                    config.PostShowScreen()
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Opens a screen as a dialog. Blocks main UI until is closed, and returns the results of the modal form.
        ''' </summary>
        ''' <param name="configurationType">The type of configuration to instantiate.</param>
        ''' <param name="spawnParameters">Spawn parameters to pass to the configuration/view/controller</param>
        ''' <returns>The result of the dialog, treated as a Screen Result.</returns>
        Public Function OpenDialog(ByVal configurationType As Type, ByVal spawnParameters As ISpawnParameters) As ScreenResult
            ' isPushed records whether this call put the dialog on _openDialogs, which decides
            ' whether the Catch block pops it.
            Dim config As Configuration = Nothing
            Dim isNewScreen As Boolean = False
            Dim isPushed As Boolean = False

            MousePointerHelper.ShowUIHourGlass()

            Try
                ' Reset the next screen to Nothing, otherwise it will be triggered again.
                NextScreenNavigation = Nothing

                ' A cached configuration keeps its DialogForm and view and is only re-initialised.
                ' A new one gets a DialogForm sized from DialogWidth and DialogHeight, with
                ' KeyPreview on so the form sees keys before its controls do.
                If Me._reuseableScreenList.ContainsKey(configurationType.FullName) Then

                    config = Me._reuseableScreenList.Item(configurationType.FullName)
                    config.IsAborted = False
                    config.Initialise(spawnParameters)
                    config.LastOpened = Now
                Else
                    config = CType(Activator.CreateInstance(configurationType), Configuration)
                    config.IsAborted = False
                    config.Initialise(spawnParameters)
                    config.LastOpened = Now
                    config.DialogForm = New DialogForm(config.DialogWidth, config.DialogHeight) With {.KeyPreview = True, .ScreenPanel = config.GetScreenView, .Configuration = config}

                    RemoveReuseableScreen()

                    Me._reuseableScreenList.Add(configurationType.FullName, config)
                    config.DialogForm.ScreenPanel.Dock = DockStyle.Fill

                    config.DialogForm.Controls.Add(config.DialogForm.ScreenPanel)

                    isNewScreen = True

                End If

                ' The owner is taken before the push: the top dialog if there is one, otherwise
                ' the main form. Nested dialogs therefore stack over each other.
                Dim parentForm As Form = CurrentForm

                Try

                    ' Reopening a dialog type whose form is already on the stack throws, for
                    ' example when a dialog opens its own type. The inner exception lists the open
                    ' dialog titles from the top down, and the Catch turns this into an aborted,
                    ' cancelled result.
                    If _openDialogs.Contains(config.DialogForm) Then
                        Dim openDialogTitles As String = $"{vbCrLf}{vbCrLf}Open Dialog Screens:"

                        For Each diag In _openDialogs
                            openDialogTitles += $"{vbCrLf}* {diag.Configuration.ScreenTitle}"
                        Next

                        Throw New Exception("The screen is already open", New Exception(openDialogTitles))
                    End If

                    config.ShowScreen()

                    ' A configuration that aborts in ShowScreen returns Cancel with no fields
                    ' before anything is pushed. Finally then skips PostShowScreen.
                    If config.IsAbortAndClose Then
                        Return New ScreenResult With {.Result = DialogResult.Cancel,
                                                  .Fields = Nothing}
                    End If

                    If isNewScreen = True Then
                        ' Apply the initial permissions and refresh when created
                        config.ApplyInitialPermissions()
                    End If

                    ' Pushed just before ShowDialog, which blocks until the dialog closes. While
                    ' the dialog is open, CurrentDialog is this form, so Application_Idle and
                    ' OnActiveWindowChanged stand aside. The result carries the dialog result
                    ' along with the configuration's fields and its row-version flag.
                    _openDialogs.Push(config.DialogForm)
                    isPushed = True

                    Return New ScreenResult With {.Result = config.DialogForm.ShowDialog(parentForm), .Fields = config.Fields, .HasRowVersionValidation = config.HasRowVersionValidation}

                Catch ex As Exception
                    ' Any failure marks the configuration aborted. AbortErrorMessage gets the full
                    ' exception text with the inner message appended, and UserAbortErrorMessage
                    ' gets the plain message.
                    config.IsAbortAndClose = True
                    config.AbortErrorMessage = ex.ToString
                    config.UserAbortErrorMessage = ex.Message

                    If ex.InnerException IsNot Nothing Then
                        config.AbortErrorMessage += $"{vbCrLf}{vbCrLf}{ex.InnerException.Message}"
                    End If

                    ' Derives a short name from the type's full name. For
                    ' Area.Main.Screens.Orders.Configuration the first segment is Area, and
                    ' stripping Area.Main.Screens. and .Configuration leaves Orders.
                    Dim screenArea As String = configurationType.FullName.Split(".")(0)
                    Dim screenName As String = configurationType.FullName.Replace($"{screenArea}.Main.Screens.", "").Replace(".Configuration", "")

                    ' Pops only what this call pushed, and only while it is still on top. A failure
                    ' before the push pops nothing, even when the top entry is a dialog of this type
                    ' that opened this one and so shares this configuration.
                    If isPushed AndAlso CurrentDialog?.Configuration Is config Then
                        DeregisterOpenDialog()
                    End If

                    ScreenCriticalError(config, screenName)

                    Return New ScreenResult With {.Result = DialogResult.Cancel}
                End Try
            Finally
                MousePointerHelper.HideUIHourGlass()

                ' With config as Nothing, the null-conditional yields Nothing and Not Nothing
                ' stays Nothing; If treats that as False, so PostShowScreen is skipped. Otherwise
                ' it runs only for a configuration that did not abort, after the dialog has
                ' closed.
                If Not config?.IsAbortAndClose Then
                    config.PostShowScreen()
                End If
            End Try
        End Function

        ''' <summary>
        ''' WARNING: Only call this method if the ShowDialog() return doesn't return the modal screen form (ie if STA threading issues arise).
        ''' </summary>
        Public Shared Sub DeregisterOpenDialog()
            ' TryPopRange with a one-element array pops at most one item, the top. The array only
            ' sizes the request and is overwritten with the popped item.
            If Not _openDialogs.IsEmpty Then
                _openDialogs.TryPopRange({_openDialogs.First})
            End If
        End Sub

        ''' <summary>
        ''' Closes all currently open screens.
        ''' </summary>
        Public Sub CloseAllScreens()
            ' Closes every dock window. The cached configurations stay in _reuseableScreenList.
            _ScreenDock.CloseAllWindows()
        End Sub

        ''' <summary>
        ''' Closes a screen by its configuration
        ''' </summary>
        Public Sub CloseScreen(ByVal configuration As Configuration)
            ' A docked screen is hidden rather than disposed, so its configuration and view stay
            ' cached for reuse. For a dialog shown with ShowDialog, setting DialogResult closes
            ' it, and ShowDialog in OpenDialog returns Cancel.
            configuration.IsContentShowing = False

            If configuration.ScreenWindow IsNot Nothing Then
                ' Docked screen
                If configuration.ScreenWindow.DockTabStrip IsNot Nothing Then
                    configuration.ScreenWindow.DockTabStrip.ResumeDrawing()
                End If

                configuration.ScreenWindow.Hide()
            ElseIf configuration.DialogForm IsNot Nothing Then
                configuration.DialogForm.DialogResult = DialogResult.Cancel
            End If

        End Sub

#End Region

        ''' <summary>
        ''' Checks if a screen is already open or not.
        ''' </summary>
        Public Function IsScreenOpen(ByVal screenName As String) As Boolean
            ' Compares window names, which equal cache keys, so a cached configuration counts as
            ' open only while a window of that name is in DockWindows.
            Dim result As Boolean = False

            For Each dw As DockWindow In _ScreenDock.DockWindows
                If dw.Name = screenName Then
                    result = True
                    Exit For
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' A screen the user brings to the front again (its tab, or the one left when another
        ''' closes) is refreshed, so it shows what other screens changed; its Refresh keeps a cache
        ''' that is still valid. Dock changes MainForm makes itself are ignored.
        ''' </summary>
        Private Sub OnActiveWindowChanged(ByVal sender As Object, ByVal e As DockWindowEventArgs) Handles ScreenDock.ActiveWindowChanged
            ' Skipped for activations this code makes itself, while a dialog is open, and while a
            ' navigation is pending that will show its own screen.
            If _ScreenDock.IgnoreChangedEvent OrElse CurrentDialog IsNot Nothing OrElse NextScreenNavigation IsNot Nothing Then Exit Sub
            If TypeOf e.DockWindow Is ScreenWindow AndAlso _reuseableScreenList.ContainsKey(e.DockWindow.Name) Then RefreshScreen()
        End Sub

        ''' <summary>
        ''' Vetoes closing any tab while IsModal, and tells the user to save or cancel first.
        ''' </summary>
        Protected Sub OnDockWindowClosing(ByVal sender As Object, ByVal e As DockWindowCancelEventArgs) Handles ScreenDock.DockWindowClosing
            If IsModal Then
                MessageBoxHelper.ShowOK("There are unsaved changes on the current screen." & vbNewLine & "Please Save or Cancel changes before closing the application.", False)
                e.Cancel = True
                Exit Sub
            End If
        End Sub

        Public Sub SelectApplicationWindow()
            ' MainWindowHandle is an IntPtr. It is cast to Integer to match the Integer handle
            ' parameters of the user32 declarations.
            Dim p As Process = Process.GetCurrentProcess()
            ShowWindow(CType(p.MainWindowHandle, Integer), 3)
            SetForegroundWindow(CType(p.MainWindowHandle, System.Int32))
        End Sub

        ''' <summary>
        ''' Tab items of every window except the active one are enabled unless the permission is
        ''' ReadOnly. The comparisons evaluate left to right, so the expression is (permissionType =
        ''' ReadOnly) = False. The loop casts every dock window to ScreenWindow.
        ''' </summary>
        Public Sub SetNonActiveWindows(ByVal permissionType As PermissionType, Optional ByVal buttonPermissionType As PermissionType = PermissionType.Unknown)
            For Each sw As ScreenWindow In ScreenDock.DockWindows
                If sw.Name <> ScreenDock.ActiveWindow.Name Then
                    sw.TabStripItem.Enabled = (permissionType = PermissionType.ReadOnly = False)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Re-enables every tab, undoing SetNonActiveWindows.
        ''' </summary>
        Public Sub ResetAllWindows()
            For Each sw As ScreenWindow In ScreenDock.DockWindows
                sw.TabStripItem.Enabled = True
            Next
        End Sub

        ''' <summary>
        ''' Resets the tab-filter tally of the active screen's configuration, and returns early when
        ''' there is no dock or no active window. The dictionary indexer expects the active window
        ''' to have a cache entry.
        ''' </summary>
        Public Sub ResetTabFilterEventTally()
            If ScreenDock Is Nothing OrElse ScreenDock.ActiveWindow Is Nothing Then Return
            Dim activeConfig As Configuration = _reuseableScreenList(_ScreenDock.ActiveWindow.Name)
            If Not activeConfig Is Nothing Then
                activeConfig.TabFilterEventTally.Reset()
            End If
        End Sub

        ''' <summary>
        ''' Hides the content panel while the column widths change, then shows it only if
        ''' isContentShowing is True. The expanded filter column goes to 0 and the collapsed one to
        ''' 40. A column that is not found is left alone.
        ''' </summary>
        Public Sub CollapseFilterPanel(ByVal isContentShowing As Boolean)
            Dim lpContent As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            If lpContent Is Nothing Then Exit Sub

            'This is applied to allow the filter panel buttons to position correctly
            lpContent.Visible = False

            Dim cvsExpandedFilterPanel As ColumnStyle = App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL)
            Dim cvsCollapsedFilterPanel As ColumnStyle = App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL)
            If cvsExpandedFilterPanel IsNot Nothing Then cvsExpandedFilterPanel.Width = 0
            If cvsCollapsedFilterPanel IsNot Nothing Then cvsCollapsedFilterPanel.Width = 40

            lpContent.Visible = isContentShowing
        End Sub

        ''' <summary>
        ''' Mirror of CollapseFilterPanel: the expanded filter column goes to 215 and the collapsed
        ''' one to 0, and content visibility ends at isContentShowing.
        ''' </summary>
        Public Sub ExpandFilterPanel(ByVal isContentShowing As Boolean)
            Dim lpContent As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            If lpContent Is Nothing Then Exit Sub

            'This is applied to allow the filter panel buttons to position correctly
            lpContent.Visible = False


            Dim cvsExpandedFilterPanel As ColumnStyle = App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL)
            Dim cvsCollapsedFilterPanel As ColumnStyle = App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL)
            If cvsExpandedFilterPanel IsNot Nothing Then cvsExpandedFilterPanel.Width = 215
            If cvsCollapsedFilterPanel IsNot Nothing Then cvsCollapsedFilterPanel.Width = 0

            lpContent.Visible = isContentShowing

        End Sub

        Public Sub ExpireNextView()

            If _ScreenDock.ActiveWindow Is Nothing Then Exit Sub
            ' The active screen is closed and dropped with its view, as RemoveReuseableScreen drops
            ' one, so no open tab is left without its entry and its next opening builds it anew.
            Dim screenName As String = _ScreenDock.ActiveWindow.Name
            CloseScreen(_reuseableScreenList(screenName))
            _reuseableScreenList(screenName).Dispose()
            Me._reuseableScreenList.Remove(screenName)

        End Sub

        ''' <summary>
        ''' Refreshes the configuration behind the active window. OnActiveWindowChanged calls it
        ''' when the user brings a cached screen forward.
        ''' </summary>
        Protected Sub RefreshScreen()
            If _ScreenDock.ActiveWindow Is Nothing Then Exit Sub
            Dim activeConfig As Configuration = CType(_ScreenDock.ActiveWindow, ScreenWindow).Configuration
            activeConfig.Refresh()
        End Sub

        ''' <summary>
        ''' Reports the active window's size less a fixed border, so a window of 1012 by 736 is
        ''' shown as 1000 by 700.
        ''' </summary>
        Protected Sub ShowScreenSize()

            Dim BorderWidth = 12
            Dim BorderHeight = 36

            If _ScreenDock.ActiveWindow Is Nothing Then Exit Sub
            Dim activeConfig As Configuration = CType(_ScreenDock.ActiveWindow, ScreenWindow).Configuration
            MessageBoxHelper.ShowOK("Screen Size for " & activeConfig.ScreenTitle & vbCr & vbCr & "Width = " & (activeConfig.ScreenWindow.Size.Width - BorderWidth).ToString & vbCr & "Height = " & (activeConfig.ScreenWindow.Size.Height - BorderHeight).ToString, False)

        End Sub

        ''' <summary>
        ''' Environment.Exit(0) ends the process even if Close was cancelled, for instance by
        ''' OnFormClosing while IsModal.
        ''' </summary>
        Protected Sub MainForm_ForceExit()
            Me.Close()
            Environment.Exit(0)

        End Sub

        ''' <summary>
        ''' Returns the deepest visible control under pos, which is given in container's client
        ''' coordinates. Each level shifts the point into the child's coordinates, so (50, 40) over
        ''' a child at Left 10, Top 20 becomes (40, 20). Children are tested in Controls order and
        ''' the first hit wins; Nothing means no visible child covers the point.
        ''' </summary>
        Public Function FindControlAtPoint(ByVal container As Control, ByVal pos As Point) As Control
            Dim child As Control
            For Each child In container.Controls
                If child.Visible AndAlso child.Bounds.Contains(pos) Then
                    ' Found a child
                    ' Check for children
                    Dim foundControl As Control = FindControlAtPoint(child, New Point(pos.X - child.Left, pos.Y - child.Top))
                    If foundControl Is Nothing Then
                        ' No children found, the child control is what we seek.
                        Return child
                    Else
                        ' Return the child's child
                        Return foundControl
                    End If
                End If
            Next
            ' no child found at that point
            Return Nothing

        End Function

        ''' <summary>
        ''' Styles the main document tab strip and, when the active window floats, the tab strip
        ''' inside its floating form.
        ''' </summary>
        Private Sub SetupTabStrips()
            InitialiseTabStrip(_ScreenDock.GetDefaultDocumentTabStrip(False))
            If Not ScreenDock.ActiveWindow Is Nothing AndAlso Not ScreenDock.ActiveWindow.FloatingParent Is Nothing Then
                InitialiseTabStrip(CType(ScreenDock.ActiveWindow.TabStrip, DocumentTabStrip))
            End If
        End Sub

        Private Sub InitialiseTabStrip(ByVal tabStrip As DocumentTabStrip)
            ' StripButtons being Scroll marks a strip as already styled, so each strip is set up
            ' once and repeat calls do nothing.
            If tabStrip IsNot Nothing AndAlso tabStrip.TabStripElement.StripButtons <> StripViewButtons.Scroll Then
                tabStrip.TabStripElement.StripButtons = StripViewButtons.Scroll
                tabStrip.TabStripElement.BackColor = ColorTranslator.FromHtml("#e1e4e8")
                tabStrip.TabStripElement.ItemContainer.Padding = New Padding(0, 0, 0, 0)
                tabStrip.TabStripElement.ItemContainer.Margin = New Padding(0, 0, 5, 0)
                tabStrip.TabStripElement.ItemContainer.ButtonsPanel.ScrollLeftButton.ToolTipText = "Scroll Tabs Left"
                tabStrip.TabStripElement.ItemContainer.ButtonsPanel.ScrollRightButton.ToolTipText = "Scroll Tabs Right"
                tabStrip.TabStripElement.ContentArea.Padding = New Padding(0, 0, 0, 0)

                tabStrip.TabStripElement.DoubleClickEnabled = False
            End If
        End Sub

        ''' <summary>
        ''' Evicts one entry once the cache holds REUSEABLE_SCREEN_LIST_LIMIT or more. It picks the
        ''' undocked entry with the earliest LastOpened; only when every entry is docked does it
        ''' take the earliest overall and close it first. Example: with 40 entries, three of them
        ''' undocked and last opened at times 1, 2 and 3, the time-1 entry is disposed and removed.
        ''' That leaves 39 before the caller adds its own.
        ''' </summary>
        Private Sub RemoveReuseableScreen()
            If _reuseableScreenList.Count < REUSEABLE_SCREEN_LIST_LIMIT Then
                Exit Sub
            End If
            ' Find screen to dispose of. Start with the oldest closed screen.
            Dim oldestViewDate As Date = Now
            Dim oldestScreenName As String = Nothing

            For Each key As String In _reuseableScreenList.Keys
                ' Look for closed screens first
                If IsScreenOpen(key) = False Then
                    If _reuseableScreenList.Item(key).LastOpened < oldestViewDate Then
                        oldestViewDate = _reuseableScreenList.Item(key).LastOpened
                        oldestScreenName = key
                    End If
                End If
            Next

            If oldestScreenName Is Nothing Then
                ' Couldn't find a closed screen to dispose of. Get the oldest one regardless.
                For Each key As String In _reuseableScreenList.Keys
                    If _reuseableScreenList.Item(key).LastOpened < oldestViewDate Then
                        oldestViewDate = _reuseableScreenList.Item(key).LastOpened
                        oldestScreenName = key
                    End If
                Next
                CloseScreen(_reuseableScreenList.Item(oldestScreenName))
            End If
            _reuseableScreenList.Item(oldestScreenName).Dispose()
            _reuseableScreenList.Remove(oldestScreenName)
        End Sub

        Protected Sub RemoveAllReuseableScreens()
            ' Iterates over a copy of the keys, because removing from a Dictionary while
            ' enumerating its Keys throws. Each entry is closed, disposed and removed.
            For Each key As String In _reuseableScreenList.Keys.ToList
                CloseScreen(_reuseableScreenList.Item(key))
                _reuseableScreenList.Item(key).Dispose()
                _reuseableScreenList.Remove(key)
            Next
        End Sub

#Region " Drawing Suspension "

        ''' <summary>
        ''' Acts only when the auto-collapse setting is on and the expanded panel is visible. It
        ''' swaps the expanded panel for the collapsed one and narrows the left panel to 38 by 768,
        ''' with layout suspended.
        ''' </summary>
        Public Sub CollapseLeftMenu()
            If WFSV.IsAutoCollapseLeftMenu = False Then
                Exit Sub
            End If

            If MenuExpandedPanel.Visible = False Then
                Exit Sub
            End If

            SuspendDrawing()

            MenuExpandedPanel.Hide()
            LeftPanel.SizeInfo.AbsoluteSize = New Size(COLLAPSED_MENU_PANEL_WIDTH, MIN_HEIGHT)
            MenuCollapsedPanel.Show()

            ResumeDrawing()
        End Sub

        ''' <summary>
        ''' Mirror of CollapseLeftMenu. It needs the setting on and the collapsed panel visible, and
        ''' widens the left panel to 200.
        ''' </summary>
        Public Sub ExpandLeftMenu()
            If WFSV.IsAutoCollapseLeftMenu = False Then
                Exit Sub
            End If

            If MenuCollapsedPanel.Visible = False Then
                Exit Sub
            End If

            SuspendDrawing()

            MenuCollapsedPanel.Hide()
            LeftPanel.SizeInfo.AbsoluteSize = New Size(EXPANDED_MENU_PANEL_WIDTH, MIN_HEIGHT)
            MenuExpandedPanel.Show()

            ResumeDrawing()
        End Sub

        ''' <summary>
        ''' Suspends layout on the active screen's window, tab strip and view, then on the main
        ''' containers and the form. The dictionary indexer expects the active window to be cached.
        ''' Each call should be paired with ResumeDrawing.
        ''' </summary>
        Private Sub SuspendDrawing()

            If _ScreenDock.ActiveWindow IsNot Nothing Then
                Dim scr As Configuration = _reuseableScreenList(_ScreenDock.ActiveWindow.Name)
                scr.ScreenWindow.SuspendLayout()
                scr.ScreenWindow.DockTabStrip.SuspendLayout()
                scr.ScreenWindow.ScreenPanel.SuspendLayout()
            End If
            MainSplitContainer.SuspendLayout()
            LeftPanel.SuspendLayout()
            RightPanel.SuspendLayout()
            MainStatusStrip.SuspendLayout()
            _ScreenDock.SuspendLayout()
            Me.SuspendLayout()
        End Sub

        ''' <summary>
        ''' Drawing is suspended first, then layout is resumed, then drawing is resumed. The layout
        ''' pass from ResumeLayout therefore runs without intermediate repaints, and the controls
        ''' paint once at the end.
        ''' </summary>
        Private Sub ResumeDrawing()
            Dim scr As Configuration = Nothing
            If _ScreenDock.ActiveWindow IsNot Nothing Then
                scr = _reuseableScreenList(_ScreenDock.ActiveWindow.Name)
                scr.ScreenWindow.SuspendDrawing()
                scr.ScreenWindow.DockTabStrip.SuspendDrawing()
            End If
            MainSplitContainer.SuspendDrawing()
            LeftPanel.SuspendDrawing()
            RightPanel.SuspendDrawing()
            MainStatusStrip.SuspendDrawing()
            _ScreenDock.SuspendDrawing()

            MainSplitContainer.ResumeLayout()
            LeftPanel.ResumeLayout()
            RightPanel.ResumeLayout()
            MainStatusStrip.ResumeLayout()
            _ScreenDock.ResumeLayout()
            Me.ResumeLayout()

            If scr IsNot Nothing Then
                scr.ScreenWindow.ResumeLayout()
                scr.ScreenWindow.DockTabStrip.ResumeLayout()
                scr.ScreenWindow.ScreenPanel.ResumeLayout()
            End If

            If scr IsNot Nothing Then
                scr.ScreenWindow.ResumeDrawing()
                scr.ScreenWindow.DockTabStrip.ResumeDrawing()
                scr.ScreenWindow.ScreenPanel.ResumeDrawing()
            End If

            MainSplitContainer.ResumeDrawing()
            LeftPanel.ResumeDrawing()
            LogoPanel.ResumeDrawing()
            RightPanel.ResumeDrawing()
            MainStatusStrip.ResumeDrawing()
            _ScreenDock.ResumeDrawing()
        End Sub

#End Region

        ''' <summary>
        ''' Builds the collapsed left-menu layout: one section with a single column padded 4 on the
        ''' left, top and right. Its first row is 30 pixels high and holds the 30-pixel expand
        ''' button, and its second row fills the remaining 100 percent with the collapsed label
        ''' indented by 4.
        ''' </summary>
        Private Function GetCollapsedMenuPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim vsaPanel As New List(Of ViewSection) From
                {
                    New ViewSection With
                        {
                            .HeightSizeType = System.Windows.Forms.SizeType.Absolute
                        }
                }

            vsaPanel(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(4, 4, 4, 0)})

            vsaPanel(0).ViewColumns(0).AddViewRow(New ViewRow With
                                            {
                                                .Padding = New Padding(0, 0, 2, 0),
                                                .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                                                .Height = 30,
                                                .ViewCells = New List(Of ViewCell) From
                                                                 {
                                                                     New ViewCell With
                                                                         {
                                                                             .Control = Me.MenuExpandButton,
                                                                             .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
                                                                             .Width = 30
                                                                         }
                                                                 }
                                            })

            vsaPanel(0).ViewColumns(0).AddViewRow(New ViewRow With
                                            {
                                                .HeightSizeType = System.Windows.Forms.SizeType.Percent,
                                                .Height = 100,
                                                .ViewCells = New List(Of ViewCell) From
                                                                 {
                                                                     New ViewCell With
                                                                         {
                                                                             .Control = Me.MenuCollapsedLabel,
                                                                             .Padding = New Padding(4, 0, 0, 0)
                                                                         }
                                                                 }
                                            })

            Return New RalnoRo.WinForms.Layout.Panels.Panel(vsaPanel, 100, Nothing)

        End Function

    End Class

End Namespace
