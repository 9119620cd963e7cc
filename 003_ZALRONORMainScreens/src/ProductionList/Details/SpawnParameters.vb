' Carries the optional production list ID that a details screen is spawned with, through the
' shared spawn-parameter interface.
Imports RalnoRo.WinForms.Interfaces

Namespace ProductionList.Details
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Sub New()
        HasSpawnCallValue = False
        _ProductionListID = Nothing
    End Sub

    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

    Public Property ProductionListID As Integer?
        Get
            Return _ProductionListID
        End Get
        Set
            _ProductionListID = Value
            ' A non-null value sets HasSpawnCallValue, but assigning Nothing afterward leaves the
            ' flag unchanged.
            If Value IsNot Nothing Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _ProductionListID As Integer?

End Class
End Namespace
