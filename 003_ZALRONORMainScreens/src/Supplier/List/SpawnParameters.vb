' Spawn parameters for the supplier list screen; HasSpawnCallValue starts False unless set.
Imports Zalronor.Common.Entities.BusinessObjects
Imports RalnoRo.WinForms.Interfaces

Namespace Supplier.List
    Public Class SpawnParameters
        Implements ISpawnParameters


        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue


    End Class
End Namespace
