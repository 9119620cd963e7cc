' Carries optional product and product type IDs into the list screen when it is spawned, and
' HasSpawnCallValue shows whether either ID was supplied.
Namespace StockAllocation_Available.List

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        Private _ProductID As Integer? = Nothing
        Public Property ProductID As Integer?
            Get
                Return Me._ProductID
            End Get
            Set(value As Integer?)
                Me._ProductID = value
                ' Only a non-null value sets the flag, and assigning Nothing afterwards leaves
                ' HasSpawnCallValue True, so the flag records that a value was ever given.
                If value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property


        Private _ProductTypeID As Integer? = Nothing
        Public Property ProductTypeID As Integer?
            Get
                Return Me._ProductTypeID
            End Get
            Set(value As Integer?)
                Me._ProductTypeID = value
                ' ProductTypeID follows the same rule as ProductID, so either ID alone sets the
                ' flag.
                If value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property


    End Class

End Namespace
