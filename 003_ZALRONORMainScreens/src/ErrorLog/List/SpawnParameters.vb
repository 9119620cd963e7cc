' Carries spawn options for the error log list screen; a new instance reports no spawn call value
' until the flag is set.
#Region " Namespaces "

Imports ZALRONOR.Common

Imports RalnoRo.WinForms.Interfaces

#End Region

Namespace ErrorLog.List
    Public Class SpawnParameters

        Implements ISpawnParameters

        Public Sub New()

            Me.HasSpawnCallValue = False

        End Sub

        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

    End Class
End Namespace
