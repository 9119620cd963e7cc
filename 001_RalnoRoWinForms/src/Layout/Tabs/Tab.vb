Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace Layout.Tabs
    ''' <summary>
    ''' One tab of a screen's TabStrip. Its permission decides whether the tab is shown
    ''' (AccessDenied hides it) and whether the user can go to it (ReadOnly or disabled tabs cannot
    ''' be selected).
    ''' </summary>
    Public Class Tab
        Implements IPermissionable

        Private ReadOnly _controlPermissions As ControlPermissionHelper
        Private _caption As String

        ''' <summary>
        ''' The strip that shows the tab, set when the tab is given to a TabStrip.
        ''' </summary>
        Friend Property TabStrip As TabStrip

        Public Sub New()
            _controlPermissions = New ControlPermissionHelper(Me)
        End Sub

        Public Property Name As String

        ''' <summary>
        ''' Same as Name: the key the strip knows the tab by.
        ''' </summary>
        Public ReadOnly Property Key As String
            Get
                Return Name
            End Get
        End Property

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = value
                If TabStrip IsNot Nothing Then TabStrip.SetCaption(Name, value)
            End Set
        End Property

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
        ''' True when the user may go to the tab.
        ''' </summary>
        Public ReadOnly Property IsSelectable As Boolean
            Get
                ' A user who may only read still views the tab; a screen's lock (modal) keeps the user out.
                Dim permissionType As PermissionType = _controlPermissions.CurrentPermissionType
                Return permissionType = PermissionType.FullAccess OrElse (permissionType = PermissionType.ReadOnly AndAlso Not _controlPermissions.IsModal)
            End Get
        End Property

        Public ReadOnly Property IsHidden As Boolean
            Get
                Return _controlPermissions.CurrentPermissionType = PermissionType.AccessDenied
            End Get
        End Property

        Public Sub ApplyPermissionType() Implements IPermissionable.ApplyPermissionType
            _controlPermissions.LastPermissionType = _controlPermissions.CurrentPermissionType

            If TabStrip IsNot Nothing Then TabStrip.ApplyTabState(Me)
        End Sub
    End Class
End Namespace
