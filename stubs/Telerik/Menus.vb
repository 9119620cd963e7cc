' Stand-in for Telerik WinControls: menu items, shown by Windows Forms tool strip items.
Imports Telerik.WinControls

Namespace Telerik.WinControls.UI

    Public MustInherit Class RadMenuItemBase
        Inherits RadItem
    End Class

    Public Class RadMenuItem
        Inherits RadMenuItemBase

        ''' <summary>
        ''' Unlike Telerik's RadMenuItem, this stub item has no Items collection, so it cannot hold
        ''' sub-items.
        ''' </summary>
        Private ReadOnly _item As New ToolStripMenuItem

        Public Sub New()
        End Sub

        Public Sub New(text As String)
            Me.Text = text
        End Sub

        Friend Overrides ReadOnly Property HostItem As ToolStripItem
            Get
                Return _item
            End Get
        End Property
    End Class

    Public Class RadMenuSeparatorItem
        Inherits RadMenuItemBase

        Private ReadOnly _item As New ToolStripSeparator

        Friend Overrides ReadOnly Property HostItem As ToolStripItem
            Get
                Return _item
            End Get
        End Property
    End Class

End Namespace
