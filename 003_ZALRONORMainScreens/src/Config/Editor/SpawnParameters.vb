' Carries the optional ConfigID passed when this editor is spawned, and flags through
' HasSpawnCallValue that one was given.
Namespace Config.Editor

    Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        Private _ConfigID As Int32? = Nothing
        Public Property ConfigID As Int32?
            Get
                Return _ConfigID
            End Get
            Set(ByVal value As Int32?)
                _ConfigID = value
                ' Assigning Nothing later never resets the flag.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
