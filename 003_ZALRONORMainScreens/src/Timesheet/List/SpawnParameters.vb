' Carries spawn options for the timesheet list through ISpawnParameters. A new instance reports no
' spawn call value until HasSpawnCallValue is set.
Imports ZALRONOR.Main.Interfaces
Imports RalnoRo.WinForms.Interfaces

Namespace Timesheet.List
Public Class SpawnParameters
    Implements ISpawnParameters

#Region "Constructor"

    Sub New()

        HasSpawnCallValue = False


    End Sub

#End Region


#Region "Properties"

    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue


#End Region


End Class
End Namespace
