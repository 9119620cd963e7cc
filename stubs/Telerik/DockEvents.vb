' Stand-in for Telerik WinControls: the dock's states, event arguments, services and floating
' window type.
Imports System.ComponentModel
Imports Telerik.WinControls.UI

Namespace Telerik.WinControls.UI.Docking

    Public Enum DockState
        Docked
        TabbedDocument
        Hidden
        AutoHide
        Floating
    End Enum

    Public Enum ContextMenuType
        DockWindow
    End Enum

    Public Class DockWindowEventArgs
        Inherits EventArgs

        Public ReadOnly Property DockWindow As DockWindow

        Public Sub New(dockWindow As DockWindow)
            Me.DockWindow = dockWindow
        End Sub
    End Class

    Public Class DockWindowCancelEventArgs
        Inherits CancelEventArgs

        Public ReadOnly Property DockWindow As DockWindow

        Public Sub New(dockWindow As DockWindow)
            Me.DockWindow = dockWindow
        End Sub
    End Class

    Public Class DockStateChangingEventArgs
        Inherits DockWindowCancelEventArgs

        Public ReadOnly Property NewDockState As DockState

        Public Sub New(dockWindow As DockWindow, newDockState As DockState)
            MyBase.New(dockWindow)
            Me.NewDockState = newDockState
        End Sub
    End Class

    Public Class ContextMenuDisplayingEventArgs
        Inherits CancelEventArgs

        Public ReadOnly Property MenuType As ContextMenuType
        Public ReadOnly Property DockWindow As DockWindow
        Public ReadOnly Property MenuItems As List(Of RadMenuItemBase)

        Public Sub New(menuType As ContextMenuType, dockWindow As DockWindow, menuItems As List(Of RadMenuItemBase))
            Me.MenuType = menuType
            Me.DockWindow = dockWindow
            Me.MenuItems = menuItems
        End Sub
    End Class

    Public Class ContextMenuItemClickEventArgs
        Inherits EventArgs

        Public ReadOnly Property Item As RadMenuItemBase
        Public ReadOnly Property DockWindow As DockWindow

        Public Sub New(item As RadMenuItemBase, dockWindow As DockWindow)
            Me.Item = item
            Me.DockWindow = dockWindow
        End Sub
    End Class

    ''' <summary>A service of a RadDock, found with RadDock.GetService.</summary>
    Public MustInherit Class RadDockService
        Public ReadOnly Property DockManager As RadDock

        Protected Sub New(dockManager As RadDock)
            Me.DockManager = dockManager
        End Sub
    End Class

    ''' <summary>
    ''' Shows a dock window's tab menu (Close, Close All But This, Close All). Handlers of
    ''' ContextMenuDisplaying may hide, disable or cancel items before it shows; after
    ''' ContextMenuItemClicked is raised the clicked item's own action runs.
    ''' </summary>
    Public Class ContextMenuService
        Inherits RadDockService

        Public Event ContextMenuDisplaying As EventHandler(Of ContextMenuDisplayingEventArgs)
        Public Event ContextMenuItemClicked As EventHandler(Of ContextMenuItemClickEventArgs)

        Public Sub New(dockManager As RadDock)
            MyBase.New(dockManager)
        End Sub

        ''' <summary>
        ''' Every window gets the same three close items in this stub, whatever its kind or state.
        ''' Telerik builds the menu from the window, so a tool window there also offers dock-state
        ''' items such as Floating and Auto Hide.
        ''' </summary>
        Public Sub DisplayContextMenu(dockWindow As DockWindow, screenLocation As Point)
            Dim items As New List(Of RadMenuItemBase) From {
                New RadMenuItem("Close") With {.Name = "CloseWindow"},
                New RadMenuItem("Close All But This") With {.Name = "CloseAllButThis"},
                New RadMenuItem("Close All") With {.Name = "CloseAll"}
            }

            Dim e As New ContextMenuDisplayingEventArgs(ContextMenuType.DockWindow, dockWindow, items)
            RaiseEvent ContextMenuDisplaying(Me, e)
            If e.Cancel Then Return

            Dim menu As New ContextMenuStrip
            For Each item In e.MenuItems
                Dim clicked As RadMenuItemBase = item
                menu.Items.Add(item.HostItem)
                AddHandler item.HostItem.Click, Sub(s, a) OnItemClicked(clicked, dockWindow)
            Next
            AddHandler menu.Closed, Sub(s, a) DockManager.BeginInvoke(New Action(AddressOf menu.Dispose))
            menu.Show(screenLocation)
        End Sub

        Private Sub OnItemClicked(item As RadMenuItemBase, dockWindow As DockWindow)
            RaiseEvent ContextMenuItemClicked(Me, New ContextMenuItemClickEventArgs(item, dockWindow))

            Select Case item.Name
                Case "CloseWindow"
                    DockManager.CloseWindow(dockWindow)
                Case "CloseAllButThis"
                    For Each other In DockManager.DockWindows.ToList()
                        If other IsNot dockWindow Then DockManager.CloseWindow(other)
                    Next
                Case "CloseAll"
                    DockManager.CloseAllWindows()
            End Select
        End Sub
    End Class

    ''' <summary>The form of a floated window. The stand-in does not float windows.</summary>
    Public Class FloatingWindow
        Inherits RadForm

        Public Property SnapToScreen As Boolean
    End Class

End Namespace
