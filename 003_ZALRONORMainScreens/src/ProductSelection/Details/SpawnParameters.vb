Imports RalnoRo.WinForms.Interfaces

Namespace ProductSelection.Details
    ''' <summary>
    ''' Carries an optional product ID into a spawned screen, and raises HasSpawnCallValue once a
    ''' real ID is set.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

        Private _ProductID As Integer?

        Public Sub New()
            HasSpawnCallValue = False
            ProductID = Nothing
        End Sub

        ''' <exclude/>
        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
        Public Property ProductID As Integer?
            Set(value As Integer?)
                ' Setting Nothing stores Nothing but leaves an earlier True flag unchanged.
                _ProductID = value
                If value IsNot Nothing Then
                    HasSpawnCallValue = True
                End If
            End Set
            Get
                Return _ProductID
            End Get
        End Property
    End Class
End Namespace
