' Carries the optional error log ID given when the editor is spawned, and flags through
' HasSpawnCallValue whether an ID was supplied.
Imports ZALRONOR.Common

Namespace ErrorLog.Editor

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Sub New()
        End Sub

        Public Property HasSpawnCallValue As Boolean = False _
            Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        Private _ErrorLogID As Integer? = Nothing
        Public Property ErrorLogID As Integer?
            Get
                Return _ErrorLogID
            End Get
            Set(value As Integer?)
                _ErrorLogID = value
                ' Setting Nothing later leaves the flag as it was, so once any ID has been set it
                ' stays True.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property
    End Class

End Namespace
