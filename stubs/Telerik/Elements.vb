' Stand-in for Telerik WinControls: the element classes, enumerations and theme service the
' project calls, written for plain Windows Forms.
Namespace Telerik.WinControls

    Public Enum ElementVisibility
        Visible
        Hidden
        Collapsed
    End Enum

    Public Enum RadAutoSizeMode
        Auto
        FitToAvailableSize
        WrapAroundChildren
    End Enum

    ''' <summary>
    ''' A visual part of a control. Holds its settings and tells its owner when one of them
    ''' changes, so the owner can apply it to the Windows Forms object that draws it.
    ''' </summary>
    Public Class RadElement
        Private _name As String
        Private _visibility As ElementVisibility = ElementVisibility.Visible
        Private _enabled As Boolean = True
        Private _margin As Padding
        Private _padding As Padding
        Private _backColor As Color = Color.Empty
        Private _toolTipText As String

        Friend Event ElementChanged As EventHandler

        Public Property MinSize As Size
        Public Property DoubleClickEnabled As Boolean = True

        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
                OnElementChanged()
            End Set
        End Property

        Public Property Visibility As ElementVisibility
            Get
                Return _visibility
            End Get
            Set(value As ElementVisibility)
                _visibility = value
                OnElementChanged()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                OnElementChanged()
            End Set
        End Property

        Public Property Margin As Padding
            Get
                Return _margin
            End Get
            Set(value As Padding)
                _margin = value
                OnElementChanged()
            End Set
        End Property

        Public Property Padding As Padding
            Get
                Return _padding
            End Get
            Set(value As Padding)
                _padding = value
                OnElementChanged()
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(value As Color)
                _backColor = value
                OnElementChanged()
            End Set
        End Property

        Public Property ToolTipText As String
            Get
                Return _toolTipText
            End Get
            Set(value As String)
                _toolTipText = value
                OnElementChanged()
            End Set
        End Property

        Protected Overridable Sub OnElementChanged()
            RaiseEvent ElementChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>
    ''' An element with text, shown by a Windows Forms tool strip item (HostItem).
    ''' </summary>
    Public Class RadItem
        Inherits RadElement

        Private _text As String = ""
        Private _textAlignment As ContentAlignment = ContentAlignment.MiddleLeft
        Private _autoSize As Boolean = True

        Public Property AutoSizeMode As RadAutoSizeMode = RadAutoSizeMode.Auto
        Public Property TextWrap As Boolean

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = value
                OnElementChanged()
            End Set
        End Property

        Public Property TextAlignment As ContentAlignment
            Get
                Return _textAlignment
            End Get
            Set(value As ContentAlignment)
                _textAlignment = value
                OnElementChanged()
            End Set
        End Property

        Public Property AutoSize As Boolean
            Get
                Return _autoSize
            End Get
            Set(value As Boolean)
                _autoSize = value
                OnElementChanged()
            End Set
        End Property

        ''' <summary>The Windows Forms item that shows this element, or Nothing.</summary>
        Friend Overridable ReadOnly Property HostItem As ToolStripItem
            Get
                Return Nothing
            End Get
        End Property

        Protected Overrides Sub OnElementChanged()
            Dim host As ToolStripItem = HostItem
            If host IsNot Nothing Then
                host.Name = Name
                host.Text = Text
                host.TextAlign = TextAlignment
                host.Margin = Margin
                host.Enabled = Enabled
                host.AutoSize = AutoSize
                host.ToolTipText = ToolTipText
                ' Collapsed and hidden items both leave the strip or menu.
                host.Available = (Visibility = ElementVisibility.Visible)
            End If
            MyBase.OnElementChanged()
        End Sub
    End Class

    ''' <summary>
    ''' Themes are not drawn by the stand-in: the service records the names it is given.
    ''' </summary>
    Public NotInheritable Class ThemeResolutionService
        Private Shared ReadOnly _packages As New List(Of String)

        Public Shared Property ApplicationThemeName As String

        Public Shared Function LoadPackageResource(resourcePath As String) As Boolean
            If Not _packages.Contains(resourcePath) Then _packages.Add(resourcePath)
            Return True
        End Function

        Public Shared Sub ApplyThemeToControlTree(control As Control, themeName As String)
            ' No theme is drawn; the controls keep their Windows Forms look.
        End Sub
    End Class

End Namespace

Namespace Telerik.WinControls.Primitives

    ''' <summary>The border of a panel; a width of 0 removes it.</summary>
    Public Class BorderPrimitive
        Inherits RadElement

        Private _width As Single = 1

        Public Property Width As Single
            Get
                Return _width
            End Get
            Set(value As Single)
                _width = value
                OnElementChanged()
            End Set
        End Property
    End Class

End Namespace
