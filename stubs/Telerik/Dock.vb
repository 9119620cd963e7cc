' Stand-in for Telerik WinControls: a dock of tabbed document windows on plain Windows Forms.
Imports System.Collections.ObjectModel
Imports Telerik.WinControls.UI

Namespace Telerik.WinControls.UI.Docking

    ''' <summary>The windows docked in a RadDock, in tab order; also found by Name.</summary>
    Public Class DockWindowCollection
        Inherits ReadOnlyCollection(Of DockWindow)

        Friend Sub New(list As IList(Of DockWindow))
            MyBase.New(list)
        End Sub

        Default Public Overloads ReadOnly Property Item(name As String) As DockWindow
            Get
                Return Items.FirstOrDefault(Function(w) w.Name = name)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A window of a RadDock: a container control shown as a tab of the dock's document tab
    ''' strip. Hide removes it from the dock (it can be added again); Select activates it.
    ''' </summary>
    Public Class DockWindow
        Inherits RadControl

        Public ReadOnly Property TabStripItem As TabStripItem
        Public ReadOnly Property DockManager As RadDock
        Public ReadOnly Property DockState As DockState = DockState.Hidden
        Public ReadOnly Property DockTabStrip As DockTabStrip

        Public Sub New()
            TabStripItem = New TabStripItem(Me)
        End Sub

        Public Sub New(text As String)
            Me.New()
            Me.Text = text
        End Sub

        ''' <summary>The tab strip holding the window; Nothing while it is not docked.</summary>
        Public ReadOnly Property TabStrip As DockTabStrip
            Get
                Return _DockTabStrip
            End Get
        End Property

        ''' <summary>The stand-in does not float windows, so this is always Nothing.</summary>
        Public ReadOnly Property FloatingParent As FloatingWindow
            Get
                Return Nothing
            End Get
        End Property

        Friend Sub SetDocked(dock As RadDock, strip As DockTabStrip, state As DockState)
            _DockManager = dock
            _DockTabStrip = strip
            _DockState = state
        End Sub

        Public Shadows Sub Hide()
            If _DockManager IsNot Nothing Then _DockManager.HideWindow(Me)
        End Sub

        Public Shadows Sub [Select]()
            If _DockManager IsNot Nothing Then _DockManager.ActivateWindow(Me)
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            TabStripItem.Text = Me.Text
        End Sub

        ''' <summary>A window disposed while docked leaves the dock without closing events.</summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                If _DockManager IsNot Nothing AndAlso Not _DockManager.Disposing AndAlso Not _DockManager.IsDisposed Then _DockManager.RemoveWindow(Me)
                TabStripItem.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class DocumentWindow
        Inherits DockWindow

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(text As String)
            MyBase.New(text)
        End Sub
    End Class

    ''' <summary>
    ''' Holds document windows as tabs. Adding a window activates it; closing raises
    ''' DockWindowClosing (cancellable) and DockWindowClosed; hiding raises DockStateChanging
    ''' (cancellable) and DockStateChanged. A window leaving the dock is kept, not disposed, and
    ''' the tab next to it becomes active.
    ''' </summary>
    Public Class RadDock
        Inherits RadControl

        Private ReadOnly _windows As New List(Of DockWindow)
        Private ReadOnly _documentTabStrip As DocumentTabStrip
        Private ReadOnly _services As New List(Of RadDockService)
        Private _activeWindow As DockWindow

        Public Event DockWindowClosing As EventHandler(Of DockWindowCancelEventArgs)
        Public Event DockWindowClosed As EventHandler(Of DockWindowEventArgs)
        Public Event DockStateChanging As EventHandler(Of DockStateChangingEventArgs)
        Public Event DockStateChanged As EventHandler(Of DockWindowEventArgs)
        Public Event ActiveWindowChanged As EventHandler(Of DockWindowEventArgs)

        Public ReadOnly Property DockWindows As DockWindowCollection

        Public Sub New()
            DockWindows = New DockWindowCollection(_windows)
            Me.Dock = DockStyle.Fill
            _documentTabStrip = New DocumentTabStrip(Me) With {.Dock = DockStyle.Fill}
            Controls.Add(_documentTabStrip)
            _services.Add(New ContextMenuService(Me))
        End Sub

        Public ReadOnly Property ActiveWindow As DockWindow
            Get
                Return _activeWindow
            End Get
        End Property

        Public Overloads Function GetService(Of T As RadDockService)() As T
            Return _services.OfType(Of T)().FirstOrDefault()
        End Function

        Public Function GetDefaultDocumentTabStrip(createNew As Boolean) As DocumentTabStrip
            Return _documentTabStrip
        End Function

        Public Sub AddDocument(window As DockWindow)
            If Not _windows.Contains(window) Then
                _windows.Add(window)
                window.SetDocked(Me, _documentTabStrip, DockState.TabbedDocument)
                _documentTabStrip.AddWindow(window)
            End If
            ActivateWindow(window)
        End Sub

        Public Sub ActivateWindow(window As DockWindow)
            If window Is Nothing OrElse Not _windows.Contains(window) Then Return
            _documentTabStrip.SelectWindow(window)
            If window IsNot _activeWindow Then
                _activeWindow = window
                RaiseEvent ActiveWindowChanged(Me, New DockWindowEventArgs(window))
            End If
        End Sub

        Public Sub CloseWindow(window As DockWindow)
            If Not _windows.Contains(window) Then Return
            Dim e As New DockWindowCancelEventArgs(window)
            RaiseEvent DockWindowClosing(Me, e)
            If e.Cancel Then Return
            RemoveWindow(window)
            RaiseEvent DockWindowClosed(Me, New DockWindowEventArgs(window))
        End Sub

        Public Sub CloseAllWindows()
            For Each window In _windows.ToList()
                CloseWindow(window)
            Next
        End Sub

        Friend Sub HideWindow(window As DockWindow)
            If Not _windows.Contains(window) Then Return
            Dim e As New DockStateChangingEventArgs(window, DockState.Hidden)
            RaiseEvent DockStateChanging(Me, e)
            If e.Cancel Then Return
            RemoveWindow(window)
            RaiseEvent DockStateChanged(Me, New DockWindowEventArgs(window))
        End Sub

        Friend Sub RemoveWindow(window As DockWindow)
            If Not _windows.Contains(window) Then Return
            Dim index As Integer = _windows.IndexOf(window)
            _windows.Remove(window)
            _documentTabStrip.RemoveWindow(window)
            window.SetDocked(Me, Nothing, DockState.Hidden)

            If window Is _activeWindow Then
                _activeWindow = Nothing
                If _windows.Count > 0 Then ActivateWindow(_windows(Math.Min(index, _windows.Count - 1)))
            End If
        End Sub
    End Class

End Namespace
