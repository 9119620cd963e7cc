Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace Controls.Base
    ''' <summary>
    ''' Base of every framework control: a borderless host for one inner Windows Forms control,
    ''' whose shown, enabled and read-only state follows ControlPermissions.
    ''' </summary>
    Public Class BaseControl
        Inherits UserControl
        Implements IPermissionable

        Private ReadOnly _controlPermissions As ControlPermissionHelper
        Private _defaultTabStop As Boolean = True
        Private _isReadOnly As Boolean = False
        Private _paddingHeight As Integer = 0

        Public Sub New()
            MyBase.New()
            _controlPermissions = New ControlPermissionHelper(Me)
            Me.Margin = New Padding(0)
            Me.Padding = New Padding(0)
            Me.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
            Me.Height = 22
        End Sub

        Public ReadOnly Property ControlPermissions As ControlPermissionHelper
            Get
                Return _controlPermissions
            End Get
        End Property

        Public ReadOnly Property ControlPermissionHelper As ControlPermissionHelper Implements IPermissionable.ControlPermissionHelper
            Get
                Return _controlPermissions
            End Get
        End Property

        ''' <summary>
        ''' A stretchy control takes the height of an absolute layout row and is told of resizes.
        ''' </summary>
        Public Property IsStretchy As Boolean = False

        ''' <summary>
        ''' Whether the control is in the tab order while the user may change it.
        ''' </summary>
        Public Property DefaultTabStop As Boolean
            Get
                Return _defaultTabStop
            End Get
            Set(value As Boolean)
                _defaultTabStop = value
                ApplyTabStop()
            End Set
        End Property

        ''' <summary>
        ''' A filter panel's control: the user's own query, which its design permission never locks.
        ''' </summary>
        Public Property IsFilter As Boolean = False

        Public Overridable Property Caption As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = value
            End Set
        End Property

        Public ReadOnly Property IsReadOnly As Boolean
            Get
                Return _isReadOnly
            End Get
        End Property

        ''' <summary>
        ''' True while the control's change events are to be raised: events are held back while
        ''' WFSV.IsSuppressEvents is set.
        ''' </summary>
        Protected ReadOnly Property IsRaisingEvents As Boolean
            Get
                Return Not WFSV.IsSuppressEvents
            End Get
        End Property

        ''' <summary>
        ''' Shows, hides, enables, disables or locks the control as its effective permission says.
        ''' </summary>
        Public Overridable Sub ApplyPermissionType() Implements IPermissionable.ApplyPermissionType
            Dim permissionType As PermissionType = _controlPermissions.GetPermissionType(withDesign:=Not IsFilter)
            _controlPermissions.LastPermissionType = permissionType

            Select Case permissionType
                Case PermissionType.AccessDenied
                    Me.Visible = False
                Case PermissionType.DisabledNoWhitewash, PermissionType.DisabledWithWhitewash
                    Me.Visible = True
                    Me.Enabled = False
                    SetReadOnly(True)
                Case PermissionType.ReadOnly
                    Me.Visible = True
                    Me.Enabled = True
                    SetReadOnly(True)
                Case Else
                    Me.Visible = True
                    Me.Enabled = True
                    SetReadOnly(False)
            End Select

            ApplyTabStop()
        End Sub

        Private Sub SetReadOnly(value As Boolean)
            _isReadOnly = value
            OnReadOnlyChanged(value)
        End Sub

        ''' <summary>
        ''' Locks or unlocks the inner control. A control with no read-only state of its own is
        ''' disabled instead.
        ''' </summary>
        Protected Overridable Sub OnReadOnlyChanged(isReadOnly As Boolean)
            If isReadOnly AndAlso Me.Enabled Then
                For Each c As Control In Me.Controls
                    c.Enabled = False
                Next
            Else
                For Each c As Control In Me.Controls
                    c.Enabled = True
                Next
            End If
        End Sub

        Private Sub ApplyTabStop()
            Dim isTabStop As Boolean = _defaultTabStop AndAlso Not _isReadOnly
            Me.TabStop = isTabStop
            For Each c As Control In Me.Controls
                c.TabStop = isTabStop
            Next
        End Sub

        ''' <summary>
        ''' A view cell's padding is space around the inner control: the control grows by it, so
        ''' the inner control keeps the height the screen gave (text that does not fit is not drawn).
        ''' </summary>
        Protected Overrides Sub OnPaddingChanged(e As EventArgs)
            Me.Height += Me.Padding.Vertical - _paddingHeight
            _paddingHeight = Me.Padding.Vertical
            MyBase.OnPaddingChanged(e)
        End Sub

        Public Sub ResetState()
            _controlPermissions.ResetState()
        End Sub
    End Class
End Namespace
