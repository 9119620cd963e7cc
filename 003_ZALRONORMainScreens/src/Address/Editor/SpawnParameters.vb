Namespace Address.Editor


    ''' <summary>
    ''' Carries the address that the editor opens with.
    ''' </summary>
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters


        'Set the screen spawn parameters
        Property AddressID As Integer?
            Get
                Return _AddressID
            End Get
            Set(ByVal value As Integer?)
                _AddressID = value
                ' Assigning Nothing never clears the flag, so once an ID has been set it stays
                ' True.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        'Leave these in place to indicate if this screen was spawned with a 
        Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Private _AddressID As Integer? = Nothing


    End Class
End Namespace
