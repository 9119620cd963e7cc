' Carries an optional client ID as spawn parameters and records through HasSpawnCallValue whether
' a value was supplied.
Imports RalnoRo.WinForms.Interfaces
Namespace Client.Details
Public Class SpawnParameters
    Implements ISpawnParameters
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Private _ClientID As Integer? = Nothing
    Public Property ClientID As Integer?
        Get
            Return _ClientID
        End Get
        Set(value As Integer?)
            _ClientID = value
            ' The flag is only ever raised here: assigning Nothing afterwards leaves
            ' HasSpawnCallValue True.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
