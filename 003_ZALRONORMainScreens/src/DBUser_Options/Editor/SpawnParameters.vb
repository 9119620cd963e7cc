' Carries the values passed when the editor is opened. Setting a non-null DBUserID records that a
' spawn value was supplied.
Imports RalnoRo.WinForms.Interfaces

Namespace DBUser_Options.Editor
'--------------------------------------------------------------------------------------------------------------------
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Private _DBUserID As Integer? = Nothing
    Public Property DBUserID As Integer?
        Get
            Return _DBUserID
        End Get
        Set(ByVal value As Integer?)
            _DBUserID = value
            ' The flag is only ever raised. Assigning Nothing afterwards leaves HasSpawnCallValue
            ' True.
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
    End Property

End Class
'--------------------------------------------------------------------------------------------------------------------
End Namespace
