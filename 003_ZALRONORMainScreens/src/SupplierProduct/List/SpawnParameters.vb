' Carries the optional supplier, product type and product IDs supplied when this list screen is
' opened. Each setter stores its value and raises HasSpawnCallValue as soon as a non-empty ID
' arrives, which callers can read through ISpawnParameters.
Option Explicit On
Option Strict On
Option Infer On

Namespace SupplierProduct.List

    ''' <summary>
    ''' Container for the Expected Incoming Parameters for this Screen
    ''' </summary>
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region "Parameters"

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        Private _ProductID As Integer? = Nothing
        Private _ProductTypeID As Integer? = Nothing
        Private _SupplierID As Integer? = Nothing

#End Region

#Region "Properties"

        Public Property ProductID As Integer?
            Get
                Return _ProductID
            End Get
            Set

                _ProductID = Value

                ' The flag only turns on here. Assigning Nothing through these setters never
                ' resets it, so it stays True once any ID was given.
                If Value.HasValue Then HasSpawnCallValue = True

            End Set
        End Property

        Public Property ProductTypeID As Integer?
            Get
                Return _ProductTypeID
            End Get
            Set

                _ProductTypeID = Value

                If Value.HasValue Then HasSpawnCallValue = True

            End Set
        End Property

        Public Property SupplierID As Integer?
            Get
                Return _SupplierID
            End Get
            Set

                _SupplierID = Value

                If Value.HasValue Then HasSpawnCallValue = True

            End Set
        End Property

#End Region

    End Class

End Namespace
