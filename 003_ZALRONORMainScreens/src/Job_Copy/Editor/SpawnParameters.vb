Imports RalnoRo.WinForms.Interfaces

Namespace Job_Copy.Editor
Public Class SpawnParameters : Implements ISpawnParameters
    ''' <summary>
    ''' Starts False, so a fresh instance reports no spawn value until JobID gets one.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' Backing field, so the JobID setter can also raise the flag when it stores a value.
    ''' </summary>
    Private _JobID As Integer? = Nothing
    Public Property JobID As Integer?
        Get
            Return _JobID
        End Get
        Set(ByVal value As Integer?)
            ' Stored even when Nothing, so JobID can read Nothing while the flag still reads True.
            _JobID = value
            ' A value sets HasSpawnCallValue, but assigning Nothing later never clears it.
            If value.HasValue Then Me.HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
