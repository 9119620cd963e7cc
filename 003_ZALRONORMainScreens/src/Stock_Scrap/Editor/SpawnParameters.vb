Namespace Stock_Scrap.Editor

    ''' <summary>
    ''' Carries the spawn parameters behind the ISpawnParameters interface, where an assigned stock
    ''' ID also raises the HasSpawnCallValue flag, so callers can test the flag alone.
    ''' </summary>
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Starts False and is also settable on its own, apart from CurrentStockID.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False _
            Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        ''' <summary>
        ''' Nothing means no ID was given; any integer, including zero or negatives, is stored
        ''' unchecked.
        ''' </summary>
        Private _CurrentStockID As Integer? = Nothing
        Public Property CurrentStockID As Integer?
            Get
                Return _CurrentStockID
            End Get
            Set(value As Integer?)
                _CurrentStockID = value
                ' Only a non-Nothing value sets the flag. Setting Nothing afterwards never resets
                ' HasSpawnCallValue to False.
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
