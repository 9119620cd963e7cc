' Parameters object implementing ISpawnParameters that reports no spawn call value, set to False
' in the constructor.
Namespace Job_CostSummary.List

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
        Public Sub New()
            Me.HasSpawnCallValue = False
        End Sub
        Public Property [HasSpawnCallValue] As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    End Class

End Namespace
