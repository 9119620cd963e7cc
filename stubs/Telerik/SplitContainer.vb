' Stand-in for Telerik WinControls: the split container and its panels, laid out side by side
' on plain Windows Forms.
Imports System.Collections.ObjectModel
Imports System.Windows.Forms.Layout

Namespace Telerik.WinControls.UI.Docking

    Public Enum SplitPanelSizeMode
        Auto
        Absolute
        Relative
        Fill
    End Enum

    ''' <summary>How a SplitPanel is sized; a change lays its container out again.</summary>
    Public Class SplitPanelSizeInfo
        Private _absoluteSize As Size
        Private _autoSizeScale As SizeF
        Private _sizeMode As SplitPanelSizeMode = SplitPanelSizeMode.Auto

        Friend Event Changed As EventHandler

        Public Property AbsoluteSize As Size
            Get
                Return _absoluteSize
            End Get
            Set(value As Size)
                _absoluteSize = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property AutoSizeScale As SizeF
            Get
                Return _autoSizeScale
            End Get
            Set(value As SizeF)
                _autoSizeScale = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property SizeMode As SplitPanelSizeMode
            Get
                Return _sizeMode
            End Get
            Set(value As SplitPanelSizeMode)
                _sizeMode = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

End Namespace

Namespace Telerik.WinControls.UI

    Public Class SplitPanel
        Inherits RadControl

        Public ReadOnly Property SizeInfo As New Docking.SplitPanelSizeInfo

        Public Sub New()
            AddHandler SizeInfo.Changed, Sub(s, e) Parent?.PerformLayout()
        End Sub
    End Class

    Public Class SplitPanelCollection
        Inherits Collection(Of SplitPanel)

        Private ReadOnly _owner As RadSplitContainer

        Friend Sub New(owner As RadSplitContainer)
            _owner = owner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As SplitPanel)
            MyBase.InsertItem(index, item)
            _owner.Controls.Add(item)
            _owner.PerformLayout()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Dim item As SplitPanel = Me(index)
            MyBase.RemoveItem(index)
            _owner.Controls.Remove(item)
            _owner.PerformLayout()
        End Sub
    End Class

    ''' <summary>
    ''' Lays its SplitPanels out left to right: Absolute panels take their AbsoluteSize width,
    ''' the others share what is left; SplitterWidth pixels separate neighbours.
    ''' </summary>
    Public Class RadSplitContainer
        Inherits RadControl

        Private ReadOnly _layoutEngine As New SplitLayoutEngine
        Private _splitterWidth As Integer = 4

        Public ReadOnly Property SplitPanels As SplitPanelCollection

        Public Sub New()
            SplitPanels = New SplitPanelCollection(Me)
        End Sub

        Public Property SplitterWidth As Integer
            Get
                Return _splitterWidth
            End Get
            Set(value As Integer)
                _splitterWidth = value
                PerformLayout()
            End Set
        End Property

        Public Overrides ReadOnly Property LayoutEngine As LayoutEngine
            Get
                Return _layoutEngine
            End Get
        End Property

        ''' <summary>
        ''' This stub draws nothing in the SplitterWidth gaps and has no Orientation. Unlike
        ''' Telerik's RadSplitContainer, panels here always run left to right and cannot be resized
        ''' by dragging a splitter.
        ''' </summary>
        Private Class SplitLayoutEngine
            Inherits LayoutEngine

            Public Overrides Function Layout(container As Object, layoutEventArgs As LayoutEventArgs) As Boolean
                Dim split As RadSplitContainer = CType(container, RadSplitContainer)
                Dim area As Rectangle = split.DisplayRectangle
                Dim panels As List(Of SplitPanel) = split.SplitPanels.ToList()
                If panels.Count = 0 Then Return False

                Dim fixedWidth As Integer = split.SplitterWidth * (panels.Count - 1)
                Dim sharedCount As Integer = 0
                For Each p In panels
                    If p.SizeInfo.SizeMode = Docking.SplitPanelSizeMode.Absolute Then
                        fixedWidth += p.SizeInfo.AbsoluteSize.Width
                    Else
                        sharedCount += 1
                    End If
                Next

                Dim remaining As Integer = Math.Max(0, area.Width - fixedWidth)
                Dim x As Integer = area.Left
                For Each p In panels
                    Dim width As Integer
                    ' Auto, Relative and Fill panels are all treated alike here: each gets an
                    ' equal share of the leftover width. AutoSizeScale is never read, whereas
                    ' Telerik sizes a Relative panel by that scale.
                    If p.SizeInfo.SizeMode = Docking.SplitPanelSizeMode.Absolute Then
                        width = p.SizeInfo.AbsoluteSize.Width
                    Else
                        width = remaining \ sharedCount
                        remaining -= width
                        sharedCount -= 1
                    End If
                    p.Dock = DockStyle.None
                    p.SetBounds(x, area.Top, width, area.Height)
                    x += width + split.SplitterWidth
                Next
                Return False
            End Function
        End Class
    End Class

End Namespace
