Namespace JobProductItem.Editor
    ''' <summary>
    ''' Holds an optional JobProductItemID key and records in HasSpawnCallValue whether a key value
    ''' was ever supplied.
    ''' </summary>
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
        ''' <summary>
        ''' Starts False, so a fresh instance reports no key; the JobProductItemID setter is the
        ''' only code here that raises it.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue


        ' --------------------------  Primary Keys
        Private _JobProductItemID As Integer? = Nothing

        Public Property JobProductItemID As Integer?
            Get
                Return Me._JobProductItemID
            End Get
            Set(ByVal value As Integer?)
                Me._JobProductItemID = value
                ' Once set true, HasSpawnCallValue stays true. Assigning Nothing afterwards does
                ' not reset it.
                If value.HasValue Then Me.HasSpawnCallValue = True
            End Set
        End Property
    End Class
End Namespace
