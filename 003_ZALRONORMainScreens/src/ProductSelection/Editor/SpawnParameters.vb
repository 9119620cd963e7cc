Namespace ProductSelection.Editor

    Public Class SpawnParameters 
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Starts False and turns True once ProductID gets a value (assigning 5 sets it); callers
        ''' can also set it directly through the interface.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        Sub New()
            HasSpawnCallValue = False
            ' A new instance holds no product, matching the False flag.
            _ProductID = Nothing
        End Sub

        Private _ProductID As Integer?

        Public Property ProductID As Integer?
            Get
                Return _ProductID
            End Get
            Set(value As Integer?)
                ' Nothing is stored too, clearing any earlier ID.
                _ProductID = value
                ' Setting Nothing later leaves HasSpawnCallValue True; only the constructor resets
                ' it.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
