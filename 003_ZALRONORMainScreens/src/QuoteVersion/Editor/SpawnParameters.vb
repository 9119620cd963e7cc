' Carries an optional quote ID through ISpawnParameters, and giving it a value sets
' HasSpawnCallValue.
Imports RalnoRo.WinForms.Interfaces

Namespace QuoteVersion.Editor
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Private _QuoteID As Integer? = Nothing
        Public Property QuoteID As Integer?
            Get
                Return _QuoteID
            End Get
            Set(value As Integer?)
                _QuoteID = value
                ' Assigning Nothing leaves the flag unchanged, so once it is True it never resets.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
