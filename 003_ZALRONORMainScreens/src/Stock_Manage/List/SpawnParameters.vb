' Holds optional product and product type IDs for the ISpawnParameters contract, and sets
' HasSpawnCallValue as soon as either ID receives a value.
Option Infer On
Option Strict On
Option Explicit On

Imports RalnoRo.WinForms.Interfaces

Namespace Stock_Manage.List

    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Starts False; the two setters below only ever raise it, though callers can also set it
        ''' directly.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Private _ProductID As Integer? = Nothing
        Public Property ProductID As Integer?
            Get
                Return _ProductID
            End Get
            Set(value As Integer?)
                _ProductID = value
                ' Assigning Nothing leaves the flag untouched, so once raised it stays True, e.g.
                ' ProductID = 5 then ProductID = Nothing still reports a spawn value.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _ProductTypeID As Integer? = Nothing
        Public Property ProductTypeID As Integer?
            Get
                Return _ProductTypeID
            End Get
            Set(value As Integer?)
                _ProductTypeID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
