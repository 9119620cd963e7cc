' Carries the job that a job product editor is opened for. Assigning a non-null JobID marks the
' parameters as holding a spawn value.
Namespace JobProduct.Editor
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        'Put the properties of the EntityClass for the Screen here


        Private _JobID As Integer?
        Public Property JobID As Integer?
            Get
                Return _JobID
            End Get
            Set(value As Integer?)
                _JobID = value
                ' The flag is only raised here. Setting JobID back to Nothing leaves it True.
                If value IsNot Nothing Then Me.HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
