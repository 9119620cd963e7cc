' Stand-in for Telerik WinControls: the base control, the form and the scrollable panel the
' project calls, built on plain Windows Forms controls.
Imports System.ComponentModel
Imports Telerik.WinControls
Imports Telerik.WinControls.Primitives

Namespace Telerik.WinControls.UI

    Public Enum PinnedColumnPosition
        None
        Left
        Right
    End Enum

    ''' <summary>
    ''' Base of the stand-in controls: a Windows Forms panel with a root element and drawing
    ''' suspension (while suspended the control paints nothing; resuming repaints it and its
    ''' children once).
    ''' </summary>
    Public Class RadControl
        Inherits System.Windows.Forms.Panel
        Implements ISupportInitialize

        Private _isDrawingSuspended As Boolean

        Public ReadOnly Property RootElement As New RadElement
        Public Property EnableTheming As Boolean = True

        Public Sub SuspendDrawing()
            _isDrawingSuspended = True
        End Sub

        Public Sub ResumeDrawing()
            If _isDrawingSuspended Then
                _isDrawingSuspended = False
                Invalidate(True)
            End If
        End Sub

        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            If Not _isDrawingSuspended Then MyBase.OnPaintBackground(e)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            If Not _isDrawingSuspended Then MyBase.OnPaint(e)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>The title bar of a RadForm; collapsing its close button removes the form's control box.</summary>
    Public Class RadFormTitleBarElement
        Inherits RadElement

        Public ReadOnly Property CloseButton As New RadElement
    End Class

    Public Class RadFormElement
        Inherits RadElement

        Public ReadOnly Property TitleBar As New RadFormTitleBarElement
    End Class

    Public Class RadForm
        Inherits Form

        Public ReadOnly Property FormElement As New RadFormElement

        Public Sub New()
            AddHandler FormElement.TitleBar.CloseButton.ElementChanged, AddressOf CloseButton_Changed
        End Sub

        Private Sub CloseButton_Changed(sender As Object, e As EventArgs)
            Me.ControlBox = (FormElement.TitleBar.CloseButton.Visibility = ElementVisibility.Visible)
        End Sub
    End Class

    ''' <summary>The element of a RadScrollablePanel; its Border width 0 removes the panel's border.</summary>
    Public Class RadScrollablePanelElement
        Inherits RadElement

        Public ReadOnly Property Border As New BorderPrimitive
    End Class

    ''' <summary>
    ''' The panel's vertical scroll bar settings. The panel scrolls with the native Windows Forms
    ''' scroll bar, so these are kept but do not change its look.
    ''' </summary>
    Public Class RadVScrollBar
        Public ReadOnly Property ScrollBarElement As New RadElement
        Public Property Width As Integer = SystemInformation.VerticalScrollBarWidth
    End Class

    Public Class RadScrollablePanel
        Inherits RadControl

        Public ReadOnly Property PanelElement As New RadScrollablePanelElement
        Public ReadOnly Property VerticalScrollbar As New RadVScrollBar

        Public Sub New()
            Me.BorderStyle = BorderStyle.FixedSingle
            AddHandler PanelElement.Border.ElementChanged, AddressOf Border_Changed
        End Sub

        Private Sub Border_Changed(sender As Object, e As EventArgs)
            Me.BorderStyle = If(PanelElement.Border.Width > 0, BorderStyle.FixedSingle, BorderStyle.None)
        End Sub

        ''' <summary>
        ''' Called with the scroll position whenever the panel scrolls or lays out. The native
        ''' scroll bars follow the panel by themselves, so there is nothing further to align.
        ''' </summary>
        Protected Overridable Sub SynchronizeScrollbars(scrollPoint As Point)
        End Sub

        Protected Overrides Sub OnScroll(se As ScrollEventArgs)
            MyBase.OnScroll(se)
            SynchronizeScrollbars(New Point(-AutoScrollPosition.X, -AutoScrollPosition.Y))
        End Sub

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            SynchronizeScrollbars(New Point(-AutoScrollPosition.X, -AutoScrollPosition.Y))
        End Sub
    End Class

End Namespace
