' Holds the stock record identifier an editor is opened with, and tracks whether any spawn value
' has been supplied.
Namespace Stock_Correction.Editor

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        Private _CurrentStockID As Integer? = Nothing
        Public Property CurrentStockID As Integer?
            Get
                Return _CurrentStockID
            End Get
            Set(value As Integer?)
                _CurrentStockID = value
                ' Only a non-null value sets the flag, and assigning Nothing afterwards leaves the
                ' flag as it was.
                If (value.HasValue) Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
