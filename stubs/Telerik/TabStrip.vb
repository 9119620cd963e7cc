' Stand-in for Telerik WinControls: the document tab strip of a RadDock, drawn with plain
' Windows Forms controls: a row of tabs (with a close glyph and scroll buttons) over the
' content area that shows the selected window.
Imports Telerik.WinControls
Imports Telerik.WinControls.UI.Docking
Imports Telerik.WinControls.UI

Namespace Telerik.WinControls.UI

    Public Enum StripViewButtons
        None
        Auto
        Scroll
    End Enum

    Public Class RadPageViewStripButtonsPanel
        Inherits RadElement

        Public ReadOnly Property ScrollLeftButton As New RadElement
        Public ReadOnly Property ScrollRightButton As New RadElement
    End Class

    Public Class RadPageViewStripItemContainer
        Inherits RadElement

        Public ReadOnly Property ButtonsPanel As New RadPageViewStripButtonsPanel
    End Class

    ''' <summary>The settings of a tab strip's look; a change is applied to the strip at once.</summary>
    Public Class RadPageViewStripElement
        Inherits RadElement

        Private _stripButtons As StripViewButtons = StripViewButtons.Auto

        Public ReadOnly Property ItemContainer As New RadPageViewStripItemContainer
        Public ReadOnly Property ContentArea As New RadElement

        Public Property StripButtons As StripViewButtons
            Get
                Return _stripButtons
            End Get
            Set(value As StripViewButtons)
                _stripButtons = value
                OnElementChanged()
            End Set
        End Property

        Friend Sub New()
            For Each part As RadElement In {ItemContainer, ItemContainer.ButtonsPanel.ScrollLeftButton, ItemContainer.ButtonsPanel.ScrollRightButton, ContentArea}
                AddHandler part.ElementChanged, Sub(s, e) OnElementChanged()
            Next
        End Sub
    End Class

    ''' <summary>The tab of a dock window: its text, a close glyph, and the tab menu on right click.</summary>
    Public Class TabStripItem
        Inherits Control

        Private Const CLOSE_WIDTH As Integer = 16
        Private ReadOnly _window As DockWindow
        Private _isSelected As Boolean

        Friend Sub New(window As DockWindow)
            _window = window
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            SetStyle(ControlStyles.Selectable, False)
            TabStop = False
        End Sub

        Friend Property IsSelected As Boolean
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                _isSelected = value
                Invalidate()
            End Set
        End Property

        Friend ReadOnly Property TabWidth As Integer
            Get
                Return TextRenderer.MeasureText(If(Text, ""), Font).Width + CLOSE_WIDTH + 16
            End Get
        End Property

        Private ReadOnly Property CloseBounds As Rectangle
            Get
                Return New Rectangle(Width - CLOSE_WIDTH - 4, (Height - CLOSE_WIDTH) \ 2, CLOSE_WIDTH, CLOSE_WIDTH)
            End Get
        End Property

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Parent?.PerformLayout()
            Invalidate()
        End Sub

        Protected Overrides Sub OnEnabledChanged(e As EventArgs)
            MyBase.OnEnabledChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim back As Color = If(_isSelected, Color.White, Color.FromArgb(214, 219, 226))
            Using b As New SolidBrush(back)
                e.Graphics.FillRectangle(b, ClientRectangle)
            End Using
            e.Graphics.DrawRectangle(SystemPens.ControlDark, 0, 0, Width - 1, Height - 1)
            Dim fore As Color = If(Enabled, SystemColors.ControlText, SystemColors.GrayText)
            Dim textBounds As New Rectangle(6, 0, Width - CLOSE_WIDTH - 10, Height)
            TextRenderer.DrawText(e.Graphics, Text, Font, textBounds, fore, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
            TextRenderer.DrawText(e.Graphics, "x", Font, CloseBounds, fore, TextFormatFlags.VerticalCenter Or TextFormatFlags.HorizontalCenter)
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If _window.DockManager Is Nothing Then Return
            If e.Button = MouseButtons.Left AndAlso Not CloseBounds.Contains(e.Location) Then
                _window.DockManager.ActivateWindow(_window)
                ' Focus follows the tab into its window.
                If Not _window.ContainsFocus Then _window.SelectNextControl(_window, True, True, True, True)
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            Dim dock As RadDock = _window.DockManager
            If dock Is Nothing Then Return
            If e.Button = MouseButtons.Left AndAlso CloseBounds.Contains(e.Location) Then
                dock.CloseWindow(_window)
            ElseIf e.Button = MouseButtons.Right Then
                dock.GetService(Of ContextMenuService)().DisplayContextMenu(_window, PointToScreen(e.Location))
            End If
        End Sub
    End Class

End Namespace

Namespace Telerik.WinControls.UI.Docking

    ''' <summary>
    ''' A strip of tabs over a content area. Only the selected window is visible; the tabs scroll
    ''' with the two buttons at the right when they do not fit.
    ''' </summary>
    Public Class DockTabStrip
        Inherits RadControl

        Private Const HEADER_HEIGHT As Integer = 24
        Private ReadOnly _header As New System.Windows.Forms.Panel With {.Dock = DockStyle.Top, .Height = HEADER_HEIGHT}
        Private ReadOnly _content As New System.Windows.Forms.Panel With {.Dock = DockStyle.Fill}
        Private ReadOnly _scrollLeft As New Button With {.Text = "<", .Width = 20, .FlatStyle = FlatStyle.Flat, .TabStop = False}
        Private ReadOnly _scrollRight As New Button With {.Text = ">", .Width = 20, .FlatStyle = FlatStyle.Flat, .TabStop = False}
        Private ReadOnly _toolTip As New ToolTip
        Private ReadOnly _items As New List(Of TabStripItem)
        Private _firstVisible As Integer

        Public ReadOnly Property DockManager As RadDock
        Public ReadOnly Property TabStripElement As New RadPageViewStripElement

        Friend Sub New(dockManager As RadDock)
            Me.DockManager = dockManager
            Controls.Add(_content)
            Controls.Add(_header)
            _header.Controls.Add(_scrollLeft)
            _header.Controls.Add(_scrollRight)
            AddHandler _header.Layout, Sub(s, e) LayoutTabs()
            AddHandler _scrollLeft.Click, Sub(s, e) ScrollTabs(-1)
            AddHandler _scrollRight.Click, Sub(s, e) ScrollTabs(1)
            AddHandler TabStripElement.ElementChanged, Sub(s, e) ApplyElement()
        End Sub

        Friend Sub AddWindow(window As DockWindow)
            window.Dock = DockStyle.Fill
            window.Visible = False
            _content.Controls.Add(window)
            _items.Add(window.TabStripItem)
            _header.Controls.Add(window.TabStripItem)
            _header.PerformLayout()
        End Sub

        Friend Sub RemoveWindow(window As DockWindow)
            _items.Remove(window.TabStripItem)
            _header.Controls.Remove(window.TabStripItem)
            _content.Controls.Remove(window)
            _firstVisible = Math.Max(0, Math.Min(_firstVisible, _items.Count - 1))
            _header.PerformLayout()
        End Sub

        Friend Sub SelectWindow(window As DockWindow)
            For Each c As Control In _content.Controls
                c.Visible = (c Is window)
            Next
            For Each item In _items
                item.IsSelected = (item Is window.TabStripItem)
            Next
            ' Brings the selected tab into view.
            Dim index As Integer = _items.IndexOf(window.TabStripItem)
            If index >= 0 AndAlso index < _firstVisible Then _firstVisible = index
            _header.PerformLayout()
            While index > _firstVisible AndAlso window.TabStripItem.Right > TabsRight
                _firstVisible += 1
                _header.PerformLayout()
            End While
        End Sub

        Private ReadOnly Property TabsRight As Integer
            Get
                Return If(_scrollLeft.Visible, _scrollLeft.Left, _header.ClientSize.Width) - TabStripElement.ItemContainer.Margin.Right
            End Get
        End Property

        Private Sub ScrollTabs(direction As Integer)
            _firstVisible = Math.Max(0, Math.Min(_items.Count - 1, _firstVisible + direction))
            _header.PerformLayout()
        End Sub

        Private Sub LayoutTabs()
            Dim container As RadPageViewStripItemContainer = TabStripElement.ItemContainer
            Dim totalWidth As Integer = _items.Sum(Function(i) i.TabWidth)
            Dim overflow As Boolean = totalWidth + container.Padding.Horizontal > _header.ClientSize.Width - container.Margin.Horizontal
            If Not overflow Then _firstVisible = 0
            Dim showButtons As Boolean = TabStripElement.StripButtons <> StripViewButtons.None AndAlso (overflow OrElse _firstVisible > 0)

            _scrollRight.Visible = showButtons
            _scrollLeft.Visible = showButtons
            _scrollRight.SetBounds(_header.ClientSize.Width - _scrollRight.Width, 0, _scrollRight.Width, HEADER_HEIGHT)
            _scrollLeft.SetBounds(_scrollRight.Left - _scrollLeft.Width, 0, _scrollLeft.Width, HEADER_HEIGHT)

            Dim x As Integer = container.Margin.Left + container.Padding.Left
            For i As Integer = 0 To _items.Count - 1
                Dim item As TabStripItem = _items(i)
                If i < _firstVisible Then
                    item.Visible = False
                Else
                    item.SetBounds(x, 2 + container.Padding.Top, item.TabWidth, HEADER_HEIGHT - 2 - container.Padding.Vertical)
                    item.Visible = True
                    x += item.Width
                End If
            Next
        End Sub

        ''' <summary>
        ''' Only four settings reach the screen: the strip's back colour, the content area's padding
        ''' and the two scroll buttons' tooltips. Other element settings are stored but change
        ''' nothing, such as a scroll button's Visibility or Enabled, or the element's own
        ''' Visibility. In Telerik, setting an element's Visibility to Collapsed removes it from
        ''' layout.
        ''' </summary>
        Private Sub ApplyElement()
            If TabStripElement.BackColor <> Color.Empty Then _header.BackColor = TabStripElement.BackColor
            _content.Padding = TabStripElement.ContentArea.Padding
            _toolTip.SetToolTip(_scrollLeft, TabStripElement.ItemContainer.ButtonsPanel.ScrollLeftButton.ToolTipText)
            _toolTip.SetToolTip(_scrollRight, TabStripElement.ItemContainer.ButtonsPanel.ScrollRightButton.ToolTipText)
            _header.PerformLayout()
        End Sub
    End Class

    Public Class DocumentTabStrip
        Inherits DockTabStrip

        Friend Sub New(dockManager As RadDock)
            MyBase.New(dockManager)
        End Sub
    End Class

End Namespace
