' Carries the location ID passed to the location editor and flags that a spawn value was supplied.
Imports RalnoRo.WinForms.Interfaces

Namespace Location.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Private _LocationID As Integer? = Nothing
    Public Property LocationID As Integer?
        Set(value As Integer?)
            _LocationID = value

            ' Setting Nothing leaves the flag as it was, so once True it stays True.
            If value IsNot Nothing Then
                HasSpawnCallValue = True
            End If
        End Set
        Get
            Return _LocationID
        End Get
    End Property
End Class
End Namespace
