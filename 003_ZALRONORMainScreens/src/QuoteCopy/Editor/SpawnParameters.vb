' Carries an optional quote ID into the editor. Assigning a non-null ID sets HasSpawnCallValue,
' and assigning Nothing afterwards does not clear it.
Imports RalnoRo.WinForms.Interfaces

Namespace QuoteCopy.Editor
Public Class SpawnParameters : Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Private _QuoteID As Integer? = Nothing
    Public Property QuoteID As Integer?
        Get
            Return _QuoteID
        End Get
        Set(value As Integer?)
            _QuoteID = value
            If value.HasValue = True Then HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
