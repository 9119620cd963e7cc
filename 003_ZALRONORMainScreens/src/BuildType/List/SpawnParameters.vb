' Spawn parameters for this list screen, made up of a single Boolean flag that the constructor
' sets to False.
Imports RalnoRo.WinForms.Base.Interfaces
Imports RalnoRo.WinForms.Base.UnitOfWork
Imports RalnoRo.WinForms.Interfaces

Namespace BuildType.List
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Sub New()
            Me.HasSpawnCallValue = False
        End Sub

        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

    End Class
End Namespace
