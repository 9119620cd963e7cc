' Carries the optional client and job IDs given when a screen is spawned. Through
' HasSpawnCallValue it records whether either one was ever set to a value.
Imports RalnoRo.WinForms.Interfaces

Namespace JobProduct.Details

    Public Class SpawnParameters
        Implements ISpawnParameters

        Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Private _ClientID As System.Nullable(Of Integer) = Nothing

        Private _JobID As System.Nullable(Of Integer) = Nothing

        Public Property ClientID As System.Nullable(Of Integer)
            Get
                Return _ClientID
            End Get
            Set(value As System.Nullable(Of Integer))
                _ClientID = value
                ' The setters only raise the flag. Setting ClientID to a value and then back to
                ' Nothing leaves HasSpawnCallValue True.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        Public Property JobID As System.Nullable(Of Integer)
            Get
                Return _JobID
            End Get
            Set(value As System.Nullable(Of Integer))
                _JobID = value
                ' Same rule as ClientID. Either property having been given a value is enough to
                ' mark the call as carrying a value.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
