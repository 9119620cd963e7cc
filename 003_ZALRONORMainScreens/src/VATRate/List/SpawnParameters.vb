' Spawn parameters for the VAT rate list, starting with no spawn call value.
Namespace VATRate.List
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Sub New()
        Me.HasSpawnCallValue = False
    End Sub

    Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

End Class
End Namespace
