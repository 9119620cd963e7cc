' Stand-in for Telerik WinControls: the status strip and its label elements, shown by a
' Windows Forms StatusStrip.
Imports System.Collections.ObjectModel
Imports Telerik.WinControls

Namespace Telerik.WinControls.UI

    Public Class RadLabelElement
        Inherits RadItem

        Private ReadOnly _label As New ToolStripStatusLabel

        Friend Overrides ReadOnly Property HostItem As ToolStripItem
            Get
                Return _label
            End Get
        End Property
    End Class

    ''' <summary>The items of a RadStatusStrip; adding one shows it on the strip.</summary>
    Public Class RadItemOwnerCollection
        Inherits Collection(Of RadItem)

        Private ReadOnly _strip As StatusStrip

        Friend Sub New(strip As StatusStrip)
            _strip = strip
        End Sub

        Public Sub AddRange(ParamArray items As RadItem())
            For Each radItem As RadItem In items
                Add(radItem)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As RadItem)
            MyBase.InsertItem(index, item)
            If item.HostItem IsNot Nothing Then _strip.Items.Insert(Math.Min(index, _strip.Items.Count), item.HostItem)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Dim item As RadItem = Me(index)
            MyBase.RemoveItem(index)
            If item.HostItem IsNot Nothing Then _strip.Items.Remove(item.HostItem)
        End Sub
    End Class

    ''' <summary>A status bar docked at the bottom of its form.</summary>
    Public Class RadStatusStrip
        Inherits RadControl

        Private ReadOnly _strip As New StatusStrip With {.Dock = DockStyle.Fill, .SizingGrip = False}

        Public ReadOnly Property Items As RadItemOwnerCollection

        Public Sub New()
            Items = New RadItemOwnerCollection(_strip)
            Me.Dock = DockStyle.Bottom
            Me.Height = 24
            Me.Controls.Add(_strip)
        End Sub

        ''' <summary>A spring item stretches to take the strip's spare width.</summary>
        Public Sub SetSpring(item As RadItem, value As Boolean)
            Dim label = TryCast(item.HostItem, ToolStripStatusLabel)
            If label IsNot Nothing Then label.Spring = value
        End Sub
    End Class

End Namespace
