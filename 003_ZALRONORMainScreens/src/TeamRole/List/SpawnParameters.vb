' Spawn parameters for the team role list; the constructor sets HasSpawnCallValue to False, so no
' spawn call value is reported.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces

Namespace TeamRole.List
Public Class SpawnParameters
  Implements ISpawnParameters

#Region " Constructors "

  Public Sub New()
    HasSpawnCallValue = False
  End Sub

#End Region

#Region " ISpawnParameters Implementation"

  Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue


#End Region

End Class
End Namespace
