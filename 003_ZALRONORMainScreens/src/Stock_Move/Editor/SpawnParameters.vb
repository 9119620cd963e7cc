' Carries a nullable stock ID into the stock move editor and uses HasSpawnCallValue to record that
' an ID was supplied.
Imports RalnoRo.WinForms.Interfaces
Namespace Stock_Move.Editor
    Public Class SpawnParameters : Implements ISpawnParameters
        Private _CurrentStockID As Integer? = Nothing

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Public Property CurrentStockID As Integer?
            Get
                Return _CurrentStockID
            End Get
            Set(value As Integer?)
                _CurrentStockID = value
                ' This only ever sets the flag; assigning Nothing later leaves it True.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property
    End Class
End Namespace
