' Carries optional client and job IDs through ISpawnParameters. HasSpawnCallValue becomes True
' once either ID is given a value.
Imports RalnoRo.WinForms.Interfaces
Namespace Job_Cost.List
    ''' <summary>
    ''' SpawnParameters
    ''' </summary>
    Public Class SpawnParameters : Implements ISpawnParameters

        Public Property HasSpawnCallValue() As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Private _ClientID As Integer? = Nothing
        Public Property ClientID() As Integer?
            Get
                Return _ClientID
            End Get
            Set(value As Integer?)
                _ClientID = value
                ' Only a real value raises the flag. Assigning Nothing later does not reset it, so
                ' it stays True unless it is set directly.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        Private _JobID As Integer? = Nothing
        Public Property JobID() As Integer?
            Get
                Return _JobID
            End Get
            Set(value As Integer?)
                _JobID = value
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

    End Class
End Namespace
