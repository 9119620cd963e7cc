' Holds the parameters passed when the user role security editor is opened, and records whether
' any of them was actually supplied.
Namespace DBUserRoleSecurity.Editor

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        Private _UserRoleSecurityID As Integer? = Nothing
        Public Property UserRoleSecurityID As Integer?
            Get
                Return _UserRoleSecurityID
            End Get
            Set(value As Integer?)
                _UserRoleSecurityID = value
                ' Only a non-null ID sets HasSpawnCallValue. Setting Nothing leaves the flag
                ' unchanged, so once True it stays True even if the ID is later cleared.
                If value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
