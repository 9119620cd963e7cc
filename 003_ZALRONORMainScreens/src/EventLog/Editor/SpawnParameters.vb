' Carries the EventLogID the editor opens. Assigning a value sets HasSpawnCallValue to True, while
' a later assignment of Nothing leaves the flag unchanged.
Imports RalnoRo.WinForms.Interfaces

Namespace EventLog.Editor
Public Class SpawnParameters
  Implements ISpawnParameters

  ''' <summary>
  ''' ISpawnParameters Implementation
  ''' </summary>
  Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue


  Private _EventLogID As Integer? = Nothing
  Public Property EventLogID As Integer?
    Get
      Return _EventLogID
    End Get
    Set(value As Integer?)
      _EventLogID = value
      If value.HasValue Then
        Me.HasSpawnCallValue = True
      End If
    End Set
  End Property


End Class
End Namespace
