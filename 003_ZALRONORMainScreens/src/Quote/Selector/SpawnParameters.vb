Imports RalnoRo.WinForms.Interfaces

Namespace Quote.Selector

    ''' <summary>
    ''' Holds two optional IDs and a flag that turns True once either ID is given a value, so a
    ''' caller can see whether any ID was supplied.
    ''' </summary>
    Public Class SpawnParameters : Implements ISpawnParameters

        ''' <summary>
        ''' Starts False and is normally set by the ID setters, though callers can also assign it
        ''' directly.
        ''' </summary>
        Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        ''' <summary>
        ''' Nothing means no ID was given.
        ''' </summary>
        Private _Main_ClientID As Integer? = Nothing
        Private _QuoteID As Integer? = Nothing

        Property Main_ClientID As Integer?
            Get
                Return _Main_ClientID
            End Get
            Set(ByVal value As Integer?)
                _Main_ClientID = value

                ' The flag only ever turns on. Setting either ID back to Nothing does not clear
                ' it.
                If value.HasValue Then Me.HasSpawnCallValue = True
            End Set
        End Property

        Property QuoteID As Integer?
            Get
                Return _QuoteID
            End Get
            Set(ByVal value As Integer?)
                _QuoteID = value

                ' For example, setting QuoteID to 42 sets the flag even while Main_ClientID stays
                ' Nothing.
                If value.HasValue Then Me.HasSpawnCallValue = True
            End Set
        End Property
    End Class

End Namespace
