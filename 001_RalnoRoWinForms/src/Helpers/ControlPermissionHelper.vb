' Combines seven separate permission sources for one IPermissionable control into a single
' effective permission. Each source has its own field, and all of them start at FullAccess.
' GetPermissionType gathers the sources and returns the highest enum value, so the enum's order
' decides which source wins. Setting the modal, dependency, runtime or cascade source calls back
' into the control's ApplyPermissionType at once. The design, state and security setters only
' store their value, so after changing one of those the caller must call ApplyPermissionType
' itself. Assigning a SecurityGroup looks the group up for the logged-in user and stores the
' result as the security source.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace Helpers
    Public Class ControlPermissionHelper
        Private _modalPermissionType As PermissionType = PermissionType.FullAccess
        Private _runtimePermissionType As PermissionType = PermissionType.FullAccess
        Private _designPermissionType As PermissionType = PermissionType.FullAccess
        Private _securityPermissionType As PermissionType = PermissionType.FullAccess
        Private _statePermissionType As PermissionType = PermissionType.FullAccess
        Private _dependencyPermissionType As PermissionType = PermissionType.FullAccess
        Private _cascadePermissionType As PermissionType = PermissionType.FullAccess

        Private _securityGroup As String = Nothing

        ''' <summary>
        ''' The control whose ApplyPermissionType the re-applying setters call back into; only the
        ''' constructor sets it.
        ''' </summary>
        Friend control As IPermissionable

        Friend Property LastPermissionType As PermissionType

        Public ReadOnly Property CurrentPermissionType As PermissionType
            Get
                Return GetPermissionType(True)
            End Get
        End Property

        ''' <summary>
        ''' The most restrictive of the sources; without the design source for a filter panel's
        ''' control, which its design permission never locks.
        ''' </summary>
        Friend Function GetPermissionType(withDesign As Boolean) As PermissionType
            ' The list holds Integers so that Max compares the raw enum values. With withDesign
            ' False the design source is left out, leaving six entries.
            Dim permTypeList As New List(Of Integer)

            permTypeList.Add(CascadePermissionType)
            permTypeList.Add(RuntimePermissionType)
            permTypeList.Add(DependencyPermissionType)
            permTypeList.Add(StatePermissionType)
            ' The screens give filters, list grids and row buttons a hiding design permission
            ' and show them, so the design source may lock a control but never hides it.
            If withDesign Then permTypeList.Add(If(DesignPermissionType = PermissionType.AccessDenied, PermissionType.FullAccess, DesignPermissionType))
            permTypeList.Add(SecurityPermissionType)
            permTypeList.Add(ModalPermissionType)

            ' Max returns the highest numeric value, so when two sources differ, the one whose
            ' enum member sorts later decides the result.
            Return CType(permTypeList.Max, PermissionType)
        End Function

        Public ReadOnly Property IsModal As Boolean
            Get
                ' Only the modal source is checked here: IsModal is True exactly when that source
                ' is ReadOnly or AccessDenied, whatever the other sources say.
                Return ModalPermissionType = PermissionType.ReadOnly Or ModalPermissionType = PermissionType.AccessDenied
            End Get
        End Property

        Public Property ModalPermissionType As PermissionType
            Get
                Return _modalPermissionType
            End Get
            Set(value As PermissionType)
                ' Resolve turns None into DisabledNoWhitewash before the value is stored, and the
                ' control re-applies immediately.
                _modalPermissionType = Resolve(value)
                control.ApplyPermissionType()
            End Set
        End Property

        Public Property DesignPermissionType As PermissionType
            Get
                Return _designPermissionType
            End Get
            Set(value As PermissionType)
                ' Unlike the runtime sources, None here becomes FullAccess rather than a disabled
                ' state. Nothing is re-applied.
                _designPermissionType = If(value = PermissionType.None, PermissionType.FullAccess, value)
            End Set
        End Property

        Public Property StatePermissionType As PermissionType
            Get
                Return _statePermissionType
            End Get
            Set(value As PermissionType)
                value = Resolve(value)
                ' The state source only moves upward: a value that is not greater than the current
                ' one is ignored. The only way to lower it is ResetState.
                If value > _statePermissionType Then _statePermissionType = value
            End Set
        End Property

        Public Property DependencyPermissionType As PermissionType
            Get
                Return _dependencyPermissionType
            End Get
            Set(value As PermissionType)
                _dependencyPermissionType = Resolve(value)
                control.ApplyPermissionType()
            End Set
        End Property

        Public Property RuntimePermissionType As PermissionType
            Get
                Return _runtimePermissionType
            End Get
            Set(value As PermissionType)
                _runtimePermissionType = Resolve(value)
                control.ApplyPermissionType()
            End Set
        End Property

        Friend Property SecurityPermissionType As PermissionType
            Get
                Return _securityPermissionType
            End Get
            Set(value As PermissionType)
                ' Stored as given, without Resolve, so None stays None. The SecurityGroup setter
                ' writes this.
                _securityPermissionType = value
            End Set
        End Property

        Public Property CascadePermissionType As PermissionType
            Get
                Return _cascadePermissionType
            End Get
            Set(value As PermissionType)
                _cascadePermissionType = Resolve(value)
                control.ApplyPermissionType()
            End Set
        End Property

        Public Property SecurityGroup As String
            Get
                Return _securityGroup
            End Get
            Set(value As String)
                _securityGroup = value

                ' A Nothing or empty group, or having no logged-in user, leaves the security
                ' source at whatever value it already had.
                If Not SecurityGroup Is Nothing AndAlso SecurityGroup <> "" Then
                    If WFSV.IsUserLoggedIn Then
                        Dim groupPermissionType As PermissionType = WFSV.CurrentUser.SecurityContext.GetPermissionType(SecurityGroup, False)

                        ' The value is written through control.ControlPermissionHelper, and no
                        ' ApplyPermissionType follows, so the new value shows only on the next
                        ' apply.
                        control.ControlPermissionHelper.SecurityPermissionType = groupPermissionType
                    End If
                End If
            End Set
        End Property

        Public Sub New(control As IPermissionable)
            Me.control = control
        End Sub

        ''' <summary>
        ''' None set at run time disables the control.
        ''' </summary>
        Private Shared Function Resolve(value As PermissionType) As PermissionType
            Return If(value = PermissionType.None, PermissionType.DisabledNoWhitewash, value)
        End Function

        Public Sub ResetState()
            ' Writes the field directly, bypassing the setter that would refuse to lower the
            ' value.
            Me._statePermissionType = PermissionType.FullAccess
        End Sub

        Public Sub ApplyPermissionType()
            control.ApplyPermissionType()
        End Sub

    End Class

End Namespace
